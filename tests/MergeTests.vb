' A benefit family merge repoints the records it is sent to the id they are to take.
Public Class MergeTests
    Inherits ServiceTest

    ''' <summary>
    ''' Sends all given changes in one request under the test's session; the tests ignore the
    ''' returned entity and check the rows instead.
    ''' </summary>
    Private Function Merge(ParamArray changes() As MergeUtilityDataChange) As MergeUtilityEntity
        Dim entity As New MergeUtilityEntity With {.SessionID = Session}
        entity.MergeUtilityDataChangeList.AddRange(changes)
        Return Service.MergebBenefitFamilyData(entity)
    End Function

    ''' <summary>
    ''' A change names a table, the id its records take and the IDs of the records to repoint.
    ''' </summary>
    Private Shared Function Change(table As String, changeToId As Guid, ParamArray recordIds() As Guid) As MergeUtilityDataChange
        Return New MergeUtilityDataChange With {.TableName = table, .ChangeToId = changeToId, .RecordId = recordIds.ToList()}
    End Function

    ''' <summary>
    ''' Table and column names cannot be SQL parameters, so they are joined into the text; Rows(0)
    ''' throws when no row has that ID.
    ''' </summary>
    Private Shared Function Column(table As String, name As String, id As Guid) As Object
        Return Rows("SELECT " & name & " FROM " & table & " WHERE ID = @ID", New SqlParameter("@ID", id)).Rows(0)(0)
    End Function

    <Fact>
    Public Sub IncomeRecordsMoveToTheNewFamilyAndTheirAdjunctEligibilityGoes()
        Dim oldFamily = Guid.NewGuid()
        Dim newFamily = Guid.NewGuid()
        Dim card = Guid.NewGuid()
        Dim determinations = {Guid.NewGuid(), Guid.NewGuid()}
        Dim otherDetermination = Guid.NewGuid()
        Dim incomeFamilies = {Guid.NewGuid(), Guid.NewGuid(), Guid.NewGuid()}
        ' The card, three income families and three determinations all point at oldFamily, and
        ' each determination gets one AdjunctEligibility row.
        Insert("ebtcard", "ID", card, "IncF_ID", oldFamily)
        For Each incomeFamily In incomeFamilies
            Insert("IncomeFamily", "ID", incomeFamily, "BFam_ID", oldFamily)
        Next
        For Each determination In determinations.Append(otherDetermination)
            Insert("IncomeDeterm", "ID", determination, "IncF_ID", oldFamily)
            Insert("AdjunctEligibility", "ID", Guid.NewGuid(), "IncD_ID", determination)
        Next

        ' This change has Guid.Empty as its target and carries its own SetClause instead; the test
        ' expects only the two listed income families to end with BFam_ID set to newFamily.
        Dim setClause = Change("IncomeFamily", Guid.Empty, incomeFamilies(0), incomeFamilies(1))
        setClause.SetClause = "set BFam_ID = '" & newFamily.ToString().ToUpper() & "'"
        Merge(Change("ebtcard", newFamily, card), Change("IncomeDeterm", newFamily, determinations), setClause)

        Assert.Equal(newFamily, Column("ebtcard", "IncF_ID", card))
        Assert.All(determinations, Sub(id) Assert.Equal(newFamily, Column("IncomeDeterm", "IncF_ID", id)))
        Assert.Equal(oldFamily, Column("IncomeDeterm", "IncF_ID", otherDetermination))
        ' Only the AdjunctEligibility row of the determination that was not moved survives, so
        ' moving a determination removes its adjunct rows.
        Assert.Equal(otherDetermination, Assert.Single(Rows("SELECT IncD_ID FROM AdjunctEligibility").Rows)(0))
        ' Of the three income families, exactly the two named in the change are now under
        ' newFamily.
        Assert.Equal(incomeFamilies.Take(2), Rows("SELECT ID FROM IncomeFamily WHERE BFam_ID = @BFam_ID", New SqlParameter("@BFam_ID", newFamily)).Rows.Cast(Of DataRow)().Select(Function(row) CType(row(0), Guid)))
    End Sub

    <Fact>
    Public Sub ParticipantAndFamilyRecordsMoveAndOthersStay()
        Dim oldId = Guid.NewGuid()
        Dim newParticipant = Guid.NewGuid()
        Dim newFamily = Guid.NewGuid()
        Dim anthro = Guid.NewGuid()
        Dim otherAnthro = Guid.NewGuid()
        Dim residencies = {Guid.NewGuid(), Guid.NewGuid()}
        Dim otherResidency = Guid.NewGuid()
        ' oldId serves both as a participant id in Anthro and as a family id in Residency, so the
        ' table decides which column is repointed.
        Insert("Anthro", "ID", anthro, "Part_ID", oldId)
        Insert("Anthro", "ID", otherAnthro, "Part_ID", oldId)
        For Each residency In residencies.Append(otherResidency)
            Insert("Residency", "ID", residency, "BFam_ID", oldId)
        Next

        Merge(Change("Anthro", newParticipant, anthro), Change("Residency", newFamily, residencies))

        Assert.Equal(newParticipant, Column("Anthro", "Part_ID", anthro))
        Assert.Equal(oldId, Column("Anthro", "Part_ID", otherAnthro))
        Assert.All(residencies, Sub(id) Assert.Equal(newFamily, Column("Residency", "BFam_ID", id)))
        ' The unlisted record of each table still holds oldId, so only the IDs sent move.
        Assert.Equal(oldId, Column("Residency", "BFam_ID", otherResidency))
    End Sub

    <Fact>
    Public Sub ApplicationsMoveWithTheSnapshotsOfTheirCertificationStartDays()
        Dim oldMember = Guid.NewGuid()
        Dim newMember = Guid.NewGuid()
        Dim oldParticipant = Guid.NewGuid()
        Dim newParticipants = {Guid.NewGuid(), Guid.NewGuid()}
        Dim applications = {Guid.NewGuid(), Guid.NewGuid(), Guid.NewGuid()}
        Dim startDays = {#2026-04-02 10:30#, #2026-05-01 08:00#, #2026-06-01 09:00#}
        Insert("FamilyMember", "ID", oldMember)
        Insert("Participant", "ID", oldParticipant, "FMem_ID", oldMember)
        Insert("Participant", "ID", newParticipants(0), "FMem_ID", newMember)
        Insert("Participant", "ID", newParticipants(1), "FMem_ID", newMember)
        Dim sameDaySnapshots = {Guid.NewGuid(), Guid.NewGuid(), Guid.NewGuid()}
        Dim nextDaySnapshots = {Guid.NewGuid(), Guid.NewGuid(), Guid.NewGuid()}
        ' For application i the certification starts on startDays(i); one snapshot of oldMember
        ' falls at 15:00 that same day and one at midnight of the next day, e.g. 2026-04-02 10:30
        ' gives snapshots at 2026-04-02 15:00 and 2026-04-03 00:00.
        For i = 0 To 2
            Insert("Application", "ID", applications(i), "Part_ID", oldParticipant)
            Insert("Certification", "ID", Guid.NewGuid(), "App_ID", applications(i), "CertificationStartDt", startDays(i))
            Insert("CertificationSnapshot", "ID", sameDaySnapshots(i), "FMem_ID", oldMember, "CertificationStartDt", startDays(i).Date.AddHours(15))
            Insert("CertificationSnapshot", "ID", nextDaySnapshots(i), "FMem_ID", oldMember, "CertificationStartDt", startDays(i).Date.AddDays(1))
        Next

        ' Two changes on the Application table in one merge send the applications to different
        ' participants, both of whom belong to newMember.
        Merge(Change("Application", newParticipants(0), applications(0)), Change("Application", newParticipants(1), applications(1), applications(2)))

        Assert.Equal({newParticipants(0), newParticipants(1), newParticipants(1)}, applications.Select(Function(id) CType(Column("Application", "Part_ID", id), Guid)))
        ' Snapshots on an application's certification start day follow the application to
        ' newMember whatever their hour, while the next-day ones stay with oldMember.
        Assert.All(sameDaySnapshots, Sub(id) Assert.Equal(newMember, Column("CertificationSnapshot", "FMem_ID", id)))
        Assert.All(nextDaySnapshots, Sub(id) Assert.Equal(oldMember, Column("CertificationSnapshot", "FMem_ID", id)))
    End Sub

End Class
