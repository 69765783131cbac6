' Emergency FI preparation and the clinic roster counters.
Public Class EmergencyPrepTests
    Inherits ServiceTest

    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test gets its own clinic and product IDs.
    ''' </summary>
    Private ReadOnly Clinic As Guid = Guid.NewGuid()
    Private ReadOnly Formula As Guid = Guid.NewGuid()
    Private ReadOnly Milk As Guid = Guid.NewGuid()

    Public Sub New()
        ' Starts the clinic's counter at 5, so each new FI a save adds shows up as one more.
        Insert("Clinic", "ID", Clinic, "FINumbersIssued", 5)
    End Sub

    ' A state Rx of one state FI (formula 2, milk 1) and the FIs given, all pointing at that state FI.
    Private Function Prep(ParamArray fis() As FI) As EmergencyPrepDataSetEntity
        ' Formula 2 and milk 1 are the contents that a second save matches against the stored
        ' state FI.
        Dim stateFI As New StateFI With {.ID = Guid.NewGuid(), .InsertStfpID = StaffPerson, .InsertDt = Date.Now}
        stateFI.SFIContentsList.Add(New SFIContents With {.ID = Guid.NewGuid(), .PCon_ID = Formula, .SFI_ID = stateFI.ID, .ItemQt = 2, .InsertDt = Date.Now})
        stateFI.SFIContentsList.Add(New SFIContents With {.ID = Guid.NewGuid(), .PCon_ID = Milk, .SFI_ID = stateFI.ID, .ItemQt = 1, .InsertDt = Date.Now})
        Dim stateRx As New StateRx With {.ID = Guid.NewGuid(), .InsertStfpID = StaffPerson, .InsertDt = Date.Now}
        Dim rxContents As New SRxContents With {.ID = Guid.NewGuid(), .SRx_ID = stateRx.ID, .SFI_ID = stateFI.ID, .FISeqNr = 1, .InsertDt = Date.Now}
        rxContents.StateFIList.Add(stateFI)
        stateRx.SRxContentsList.Add(rxContents)
        Dim entity As New EmergencyPrepDataSetEntity With {.SessionID = Session}
        entity.StateRxList.Add(stateRx)
        ' Every FI is repointed to this call's clinic and state FI, whatever the caller set on it.
        For Each fi In fis
            fi.Cln_ID = Clinic
            fi.SFI_ID = stateFI.ID
            entity.FIList.Add(fi)
        Next
        Return entity
    End Function

    Private Shared Function Count(table As String) As Integer
        Return Rows("SELECT ID FROM " & table).Rows.Count
    End Function

    ''' <summary>
    ''' Rows(0) assumes the clinic row inserted in the constructor is there.
    ''' </summary>
    Private Function FINumbersIssued() As Integer
        Return CInt(Rows("SELECT FINumbersIssued FROM Clinic WHERE ID = @ID", New SqlParameter("@ID", Clinic)).Rows(0)(0))
    End Function

    <Fact>
    Public Sub NewContentsWriteTheStateTablesAndTheFIs()
        Dim result = Service.SaveEmergencyPrep(Prep(New FI With {.ID = Guid.NewGuid(), .Part_ID = Guid.NewGuid()},
                                                    New FI With {.ID = Guid.NewGuid(), .Part_ID = Guid.NewGuid()}))
        ' Two new FIs on a counter of 5 should end at 7, and every FI should point at the one
        ' StateFI row written.
        Assert.Empty(result.StateRxList)
        Assert.Equal({1, 2, 1, 1, 2}, {"StateFI", "SFIContents", "StateRx", "SRxContents", "FI"}.Select(AddressOf Count))
        Dim stateFI = Rows("SELECT ID FROM StateFI").Rows(0)("ID")
        Assert.All(Rows("SELECT SFI_ID FROM FI").Rows.Cast(Of DataRow)(), Sub(row) Assert.Equal(stateFI, row("SFI_ID")))
        Assert.Equal(7, FINumbersIssued())
    End Sub

    <Fact>
    Public Sub MatchingContentsReuseTheStoredStateFIAndRx()
        Dim first As New FI With {.ID = Guid.NewGuid(), .Part_ID = Guid.NewGuid()}
        Service.SaveEmergencyPrep(Prep(first))
        Dim stored = CType(Rows("SELECT ID FROM StateFI").Rows(0)("ID"), Guid)

        Dim movedPart = Guid.NewGuid()
        ' IsNew = False makes this FI an update of the stored row, not a second FI.
        Dim changed As New FI With {.ID = first.ID, .Part_ID = movedPart, .IsNew = False}
        Dim added As New FI With {.ID = Guid.NewGuid(), .Part_ID = Guid.NewGuid()}
        ' Prep makes a fresh StateFI ID here. The counts staying at one and both FIs pointing at
        ' stored show that the save matched the contents and reused the stored row.
        Service.SaveEmergencyPrep(Prep(changed, added))

        Assert.Equal({1, 2, 1, 1, 2}, {"StateFI", "SFIContents", "StateRx", "SRxContents", "FI"}.Select(AddressOf Count))
        Dim fis = Rows("SELECT ID, Part_ID, SFI_ID FROM FI").Rows.Cast(Of DataRow)().ToDictionary(Function(row) CType(row("ID"), Guid))
        Assert.Equal(movedPart, fis(first.ID)("Part_ID"))
        Assert.Equal(stored, fis(added.ID)("SFI_ID"))
        Assert.Equal(stored, fis(first.ID)("SFI_ID"))
        ' 5, plus 1 for first, plus 1 for added gives 7; the changed FI is not counted again.
        Assert.Equal(7, FINumbersIssued())
    End Sub

    <Fact>
    Public Sub ClinicRosterIdsReserveBlocksFromEachColumn()
        Insert("ClinicRoster", "Cln_ID", Clinic, "AssignedFFFamilyIDs", 100, "AssignedFFMemberIDs", 500)
        ' The return is the first ID of the block and the column keeps the last. FAM 5 from 100
        ' gives 101 and stores 105; "FAM " with its trailing space then takes 3, giving 106 and
        ' storing 108. PART 2 from 500 gives 501 and stores 502.
        Assert.Equal(101, Service.GetClinicRosterIds(Session, "FAM", Clinic, 5))
        Assert.Equal(106, Service.GetClinicRosterIds(Session, "FAM ", Clinic, 3))
        Assert.Equal(501, Service.GetClinicRosterIds(Session, "PART", Clinic, 2))
        Dim roster = Rows("SELECT * FROM ClinicRoster").Rows(0)
        Assert.Equal(108, roster("AssignedFFFamilyIDs"))
        Assert.Equal(502, roster("AssignedFFMemberIDs"))
        Assert.Equal(StaffPerson, roster("UpdateStfpID"))
    End Sub

    <Fact>
    Public Sub ClinicRosterIdsFaultForAnUnknownTypeOrClinic()
        Insert("ClinicRoster", "Cln_ID", Clinic, "AssignedFFFamilyIDs", 100, "AssignedFFMemberIDs", 500)
        ' An unknown type code or an unknown clinic each raises a fault. The counter stays at 100,
        ' so neither failed call reserved a block.
        Assert.Throws(Of FaultException(Of TALMEBEXServiceException))(Function() Service.GetClinicRosterIds(Session, "VEND", Clinic, 1))
        Assert.Throws(Of FaultException(Of TALMEBEXServiceException))(Function() Service.GetClinicRosterIds(Session, "FAM", Guid.NewGuid(), 1))
        Assert.Equal(100, Rows("SELECT AssignedFFFamilyIDs FROM ClinicRoster").Rows(0)(0))
    End Sub

End Class
