' Stand-in for the GZip compression helper of the WCF samples (Microsoft.ServiceModel.Samples), which no package
' serves: it writes an object with the DataContractSerializer and gzips it.
Namespace Microsoft.ServiceModel.Samples

    Public Class GZipCompression(Of T)
        Implements IDisposable

        Public Function Compress(obj As T) As Byte()
            Using buffer As New MemoryStream()
                Using zip As New GZipStream(buffer, CompressionMode.Compress)
                    Call New DataContractSerializer(GetType(T)).WriteObject(zip, obj)
                End Using
                Return buffer.ToArray()
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
