' The service as its clients reach it: the real host over HTTP on 127.0.0.1, a client built on the contract.
Public Class HostTests
    Inherits ServiceTest

    ''' <summary>
    ''' Builds a channel from the contract over BasicHttpBinding at the first address the running
    ''' host reports, so it is only usable once StartHost has returned; each call makes a new
    ''' factory and channel.
    ''' </summary>
    Private Function Client(app As Microsoft.AspNetCore.Builder.WebApplication) As ISystemAdminClinicServicesService
        Dim address As New EndpointAddress(app.Urls.First() & "/SystemAdminClinicServicesService.svc")
        Return New ChannelFactory(Of ISystemAdminClinicServicesService)(New BasicHttpBinding(), address).CreateChannel()
    End Function

    Private Function StartHost() As Microsoft.AspNetCore.Builder.WebApplication
        ' Port 0 lets the operating system pick a free port, which Client reads back from
        ' app.Urls; the connection string points the host at the database file this test's base
        ' constructor created.
        Dim app = Program.CreateApp({"--Urls=http://127.0.0.1:0", "--ConnectionStrings:Wic=" & DataUtility.WicConnectionString})
        app.StartAsync().Wait()
        Return app
    End Function

    <Fact>
    Public Sub GetWithUnknownSessionFaultsWithTheTrackingNumberOfItsErrorLogRow()
        Using app = StartHost()
            ' Through the host the fault arrives typed; its tracking number must match the one in
            ' the single ErrorLog row, and Single fails if the failure logged no row or several.
            Dim fault = Assert.Throws(Of FaultException(Of TALMEBEXServiceException))(Sub() Client(app).GetGrowthData(Guid.NewGuid()))
            Dim logged = Rows("SELECT TrackingNo, SourceDc FROM ErrorLog").Rows.Cast(Of DataRow)().Single()
            Assert.Equal(CInt(logged("TrackingNo")), fault.Detail.ErrorTrackingNo)
            Assert.Equal("WCF Services - GetGrowthData", CStr(logged("SourceDc")))
            Assert.Equal("Session does not exist", fault.Detail.Message)
        End Using
    End Sub

    <Fact>
    Public Sub SaveWithUnknownSessionFaultsWithTrackingNumberZeroAndLogsNothing()
        Using app = StartHost()
            Dim fault = Assert.Throws(Of FaultException(Of TALMEBEXServiceException))(
                Sub() Client(app).SaveRisk(New RiskDatasetEntity With {.SessionID = Guid.NewGuid()}))
            ' Unlike the Get, a Save whose session is unknown reports tracking number 0 and leaves
            ' ErrorLog empty.
            Assert.Equal(0, fault.Detail.ErrorTrackingNo)
            Assert.Empty(Rows("SELECT TrackingNo FROM ErrorLog").Rows)
        End Using
    End Sub

    <Fact>
    Public Sub SaveThatFailsAfterTheSessionCheckLogsTheEntityItWasSent()
        ' Dropping the table lets the session check pass and makes the save itself fail, so the
        ' failure is logged together with the entity.
        DataUtility.Execute("DROP TABLE Risk")
        Dim sent As New RiskDatasetEntity With {.SessionID = Session}
        sent.RiskList.Add(New Risk With {.ID = Guid.NewGuid(), .DescriptionDc = "sent"})
        Dim fault = Assert.Throws(Of FaultException(Of TALMEBEXServiceException))(Sub() Service.SaveRisk(sent))
        Dim logged = Rows("SELECT TrackingNo, CompressedEntity FROM ErrorLog").Rows.Cast(Of DataRow)().Single()
        Assert.Equal(CInt(logged("TrackingNo")), fault.Detail.ErrorTrackingNo)
        ' CompressedEntity is read back by ungzipping it and then reading it with
        ' DataContractSerializer, so the stored bytes must be the serialized entity gzipped.
        Using zip As New Compression.GZipStream(New MemoryStream(CType(logged("CompressedEntity"), Byte())), Compression.CompressionMode.Decompress)
            Dim unzipped = CType(New Runtime.Serialization.DataContractSerializer(GetType(RiskDatasetEntity)).ReadObject(zip), RiskDatasetEntity)
            Assert.Equal(Session, unzipped.SessionID)
            Assert.Equal(sent.RiskList(0).ID, unzipped.RiskList.Single().ID)
            Assert.Equal("sent", unzipped.RiskList.Single().DescriptionDc)
        End Using
    End Sub

End Class
