' The start: reads appsettings.json, creates the missing tables, and serves the service through SoapCore.
Public Module Program

    Public Sub Main(args As String())
        CreateApp(args).Run()
    End Sub

    Public Function CreateApp(args As String()) As WebApplication
        Dim builder = WebApplication.CreateBuilder(New WebApplicationOptions With {.Args = args, .ContentRootPath = AppContext.BaseDirectory})
        DataUtility.WicConnectionString = builder.Configuration.GetConnectionString("Wic")
        CreateTables()
        builder.Services.AddSoapCore()
        builder.Services.AddScoped(Of SystemAdminClinicServicesService)()
        Dim app = builder.Build()
        CType(app, IApplicationBuilder).UseSoapEndpoint(Of SystemAdminClinicServicesService)("/SystemAdminClinicServicesService.svc", New SoapEncoderOptions(), SoapSerializer.DataContractSerializer)
        Return app
    End Function

    ' Runs schema.sql on the database of DataUtility.WicConnectionString.
    Public Sub CreateTables()
        DataUtility.Execute(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "schema.sql")))
    End Sub

End Module
