' Describes a generation request by transaction type and a DateFrom–DateTo range, and maps each
' type to a three-character code and an uppercase label through two shared functions that need no
' instance.
Namespace VO
Public Class GenerateGL
    Inherits Common
    ''' <summary>
    ''' Names and numbers match GenerateType.Values member for member, so the two convert by integer
    ''' cast.
    ''' </summary>
    Public Enum TypeValue
        All = 0
        Receive = 1
        Sales = 2
        AccountPayable = 3
        AccountReceivable = 4
        Cost = 5
        Journal = 6
    End Enum
    Public Property ID As String
    Public Property TypeID As TypeValue
    Public Property DateFrom As Date
    Public Property DateTo As Date
    ''' <summary>
    ''' Declared without an As clause, so callers receive an Object holding a String; for example,
    ''' Cost (5) gives "CO1".
    ''' </summary>
    Public Shared Function TypeToInitial(ByVal type As TypeValue)
        Dim init As String = ""
        Select Case type
            Case TypeValue.Receive
                init = "RV1"
            Case TypeValue.AccountPayable
                init = "AP1"
            Case TypeValue.Sales
                init = "SO1"
            Case TypeValue.AccountReceivable
                init = "AR1"
            Case TypeValue.Cost
                init = "CO1"
            Case TypeValue.Journal
                init = "JU1"
            ' Catches All and any number outside 1 to 6, such as CType(9, TypeValue), both
            ' yielding "ALL".
            Case Else
                init = "ALL"
        End Select
        Return init
    End Function
    ''' <summary>
    ''' Uses the same cases as TypeToInitial, so a type's code and label stay paired; it also
    ''' returns Object.
    ''' </summary>
    Public Shared Function TypeToName(ByVal type As TypeValue)
        Dim name As String = ""
        Select Case type
            Case TypeValue.Receive
                name = "PEMBELIAN"
            Case TypeValue.AccountPayable
                name = "PEMBAYARAN HUTANG"
            Case TypeValue.Sales
                name = "PENJUALAN"
            Case TypeValue.AccountReceivable
                name = "PELUNASAN PIUTANG"
            Case TypeValue.Cost
                name = "BIAYA"
            Case TypeValue.Journal
                name = "JURNAL UMUM"
            Case Else
                name = "ALL"
        End Select
        Return name
    End Function
End Class
End Namespace
