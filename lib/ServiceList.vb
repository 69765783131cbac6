Namespace TALMEBEX.Services.Base

    Public Class ServiceList(Of T)
        Inherits List(Of T)

        ''' <summary>
        ''' Wraps the Sub below into a fresh list, so each call returns only this search's matches.
        ''' </summary>
        Public Function FindInTheList(criteria As Hashtable) As ServiceList(Of T)
            Dim results As New ServiceList(Of T)
            FindInTheList(criteria, results)
            Return results
        End Function

        ' Adds to results the items whose properties named by the keys equal the values.
        Public Sub FindInTheList(criteria As Hashtable, results As ServiceList(Of T))
            ' Items are appended in list order, and results is not cleared first.
            For Each item As T In Me
                ' Empty criteria match every item. An unknown or wrongly cased name makes
                ' GetProperty return Nothing and the call throw. Object.Equals needs equal types
                ' too, so a Short 5 never equals an Integer 5.
                If criteria.Keys.Cast(Of String)().All(Function(name) Object.Equals(GetType(T).GetProperty(name).GetValue(item), criteria(name))) Then
                    results.Add(item)
                End If
            Next
        End Sub

    End Class

End Namespace
