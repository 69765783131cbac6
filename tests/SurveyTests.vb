''' <summary>
''' Checks survey saving and searching against the per-test database. One test fills the entity from
''' GetNewSurvey with a survey, saves it with SaveSurvey under its ID, and reads it back both singly
''' through GetSurvey and in the GetSurveys list. The other inserts three surveys straight into the
''' table, one without dates, and calls GetSurveySearch with each filter on its own and with none.
''' Sorted orders the IDs on both sides, so the checks ignore result order.
''' </summary>
Public Class SurveyTests
    Inherits ServiceTest

    <Fact>
    Public Sub NewSurveySavedComesBackByItsIdAndInTheList()
        Dim entity = Service.GetNewSurvey(Session)
        entity.SessionID = Session
        Dim survey As New Survey With {.ID = Guid.NewGuid(), .TitleDc = "Breastfeeding", .FFClinicID = 7, .FFLocalAgencyID = 3,
                                       .BeginDt = #1/5/2026#, .EndDt = #2/5/2026#}
        entity.SurveyList.Add(survey)
        Service.SaveSurvey(survey.ID, entity)

        Dim stored = Assert.Single(Service.GetSurvey(Session, survey.ID).SurveyList)
        Assert.Equal("Breastfeeding", stored.TitleDc)
        Assert.Equal(7, stored.FFClinicID.Value)
        ' FFLocalAgencyID holds a Short, so the expected value is written 3S.
        Assert.Equal(3S, stored.FFLocalAgencyID.Value)
        Assert.Equal(#2/5/2026#, stored.EndDt.Value)
        Assert.Equal(survey.ID, Assert.Single(Service.GetSurveys(Session).SurveyList).ID)
    End Sub

    <Fact>
    Public Sub SurveySearchKeepsTheSurveysThatMatch()
        Dim alpha = Guid.NewGuid()
        Dim beta = Guid.NewGuid()
        Dim undated = Guid.NewGuid()
        Insert("Survey", "ID", alpha, "TitleDc", "Alpha", "FFClinicID", 1, "FFLocalAgencyID", 10, "BeginDt", #1/10/2026 9:00AM#, "EndDt", #3/10/2026 5:00PM#)
        Insert("Survey", "ID", beta, "TitleDc", "Beta", "FFClinicID", 2, "FFLocalAgencyID", 20, "BeginDt", #2/1/2026 9:00AM#, "EndDt", #2/20/2026 5:00PM#)
        Insert("Survey", "ID", undated, "TitleDc", "Gamma", "FFClinicID", 1, "FFLocalAgencyID", 20)
        Dim search = Function(name As String, clinic As Integer?, agency As Short?, startDate As Date?, endDate As Date?)
                         Return Sorted(Service.GetSurveySearch(Session, name, clinic, agency, startDate, endDate).SurveySearchResultList.Select(Function(survey) survey.ID).ToArray())
                     End Function

        Assert.Equal(Sorted(alpha), search("Alpha", Nothing, Nothing, Nothing, Nothing))
        Assert.Equal(Sorted(alpha, undated), search(Nothing, 1, Nothing, Nothing, Nothing))
        Assert.Equal(Sorted(beta, undated), search(Nothing, Nothing, 20S, Nothing, Nothing))
        Assert.Equal(Sorted(alpha, beta), search(Nothing, Nothing, Nothing, #1/1/2026#, #3/31/2026#))
        ' A start of 1/15 drops alpha, which begins 1/10, and keeps beta, which begins 2/1; the
        ' undated survey matches no date filter.
        Assert.Equal(Sorted(beta), search(Nothing, Nothing, Nothing, #1/15/2026#, #3/31/2026#))
        Assert.Equal(Sorted(beta), search(Nothing, Nothing, Nothing, #2/1/2026#, Nothing))
        ' With only an end of 3/10, alpha, ending 3/10 at 5 PM, is found and beta, ending 2/20, is
        ' not.
        Assert.Equal(Sorted(alpha), search(Nothing, Nothing, Nothing, Nothing, #3/10/2026#))
        Assert.Equal(Sorted(alpha, beta, undated), search(Nothing, Nothing, Nothing, Nothing, Nothing))
    End Sub

    Private Shared Function Sorted(ParamArray ids() As Guid) As Guid()
        Return ids.OrderBy(Function(id) id).ToArray()
    End Function

End Class
