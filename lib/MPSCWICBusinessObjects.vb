Namespace TALMEBEX.MPSCWICBusinessObjects

    <DataContract()>
    Public Class FI
        Inherits ServiceBusinessObject

        ''' <summary>
        ''' The emergency prep save gives Cln_ID the clinic and SFI_ID the state FI whose contents
        ''' this FI draws on.
        ''' </summary>
        <DataMember()> Public Property Part_ID As Guid
        <DataMember()> Public Property Cln_ID As Guid
        <DataMember()> Public Property SFI_ID As Guid

    End Class

    <DataContract()>
    Public Class StateRx
        Inherits ServiceBusinessObject

        <DataMember()> Public Property InsertStfpID As Guid
        <DataMember()> Public Property InsertDt As Date
        ''' <summary>
        ''' Children of the Rx; each SRxContents sets SRx_ID back to this Rx's ID.
        ''' </summary>
        <DataMember()> Public Property SRxContentsList As New ServiceList(Of SRxContents)

    End Class

    <DataContract()>
    Public Class SRxContents
        Inherits ServiceBusinessObject

        <DataMember()> Public Property SRx_ID As Guid
        <DataMember()> Public Property SFI_ID As Guid
        ''' <summary>
        ''' A Byte, so the sequence number runs from 0 to 255.
        ''' </summary>
        <DataMember()> Public Property FISeqNr As Byte
        <DataMember()> Public Property InsertStfpID As Guid
        <DataMember()> Public Property InsertDt As Date
        ''' <summary>
        ''' Holds the StateFI named by SFI_ID, so the whole tree can go in one message.
        ''' </summary>
        <DataMember()> Public Property StateFIList As New ServiceList(Of StateFI)

    End Class

    <DataContract()>
    Public Class StateFI
        Inherits ServiceBusinessObject

        <DataMember()> Public Property InsertStfpID As Guid
        <DataMember()> Public Property InsertDt As Date
        ''' <summary>
        ''' Each item's SFI_ID points back at this StateFI's ID.
        ''' </summary>
        <DataMember()> Public Property SFIContentsList As New ServiceList(Of SFIContents)

    End Class

    <DataContract()>
    Public Class SFIContents
        Inherits ServiceBusinessObject

        <DataMember()> Public Property PCon_ID As Guid
        <DataMember()> Public Property SFI_ID As Guid
        ''' <summary>
        ''' Quantity of the product PCon_ID names; in the emergency prep data, for example, formula
        ''' is 2 and milk 1.
        ''' </summary>
        <DataMember()> Public Property ItemQt As Short
        <DataMember()> Public Property InsertStfpID As Guid
        <DataMember()> Public Property InsertDt As Date

    End Class

End Namespace
