Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml
Imports SPICommonLib
Imports SPICommonLib.SPICommon

''' <summary>
''' The product licence: the signed primary licence (row "PL", file SPILicense.lic) and the usage
''' data the suite keeps beside it (row "TL", the audit file).
''' A primary licence is XML:
''' <code>
''' &lt;?xml version="1.0" encoding="utf-8"?&gt;
''' &lt;SPILicense&gt;
'''   &lt;License OrgId="12" OrgName="..." PrimaryProductId="3"&gt;
'''     &lt;Product Id="3" Servers="2" Workstations="5" TrialServers="0" TrialWrksta="0" Expiration="2030-12-31"
'''              TempActivationDays="30" ActivationRequired="true" LicOptions="0" Limit1Total="0"&gt;
'''       &lt;Machine Key="..." ActivationId="{guid}" ComputerName="..." SID="..." NICMAC="..."
'''                ServerCount="1" WorkstationCount="0" Expiration="..." Limit1="0"/&gt;
'''     &lt;/Product&gt;
'''   &lt;/License&gt;
'''   &lt;PublicKey&gt;&amp;lt;RSAKeyValue&amp;gt;...&lt;/PublicKey&gt;
'''   &lt;Signature&gt;base64&lt;/Signature&gt;
''' &lt;/SPILicense&gt;
''' </code>
''' Signature is the RSA PKCS#1 SHA-256 signature of the UTF-8 bytes of the License element as
''' XmlDocument.OuterXml gives it, made with the private half of PublicKey. A licence loads only when
''' the signature is valid, the primary product has not expired and PublicKey is the product's
''' licence key; otherwise LoadLicenseString throws and no product is licensed.
''' </summary>
Public Class SPILicense
    Implements IDisposable

    ''' <summary>LicOptions bit: the temporary activation period of machines never runs out.</summary>
    Public Const LicOption_IgnoreTempLicExpiration As Integer = 1

    <Flags()> Public Enum Activations_Flags
        AFlg_Add = 1
        AFlg_Delete = 2
    End Enum

    ''' <summary>One machine counted against a product.</summary>
    Public Class SPI_ActiveMachine
        Private m_Key As String
        Public ActivationId As Guid
        Public ComputerName As String = ""
        Public SID As String = ""
        Public NICMAC As String = ""
        Public ServerCount As Integer
        Public WorkstationCount As Integer
        Public Expiration As Date
        Public FromPrimaryLicense As Boolean
        Public FromTempLicense As Boolean
        Public IsLicensed As Boolean
        Public Flags As Activations_Flags
        Public Limit1 As Long
        Public Limit1Current As Long

        ''' <summary>Fixed at the first read: the NIC MAC, else the SID, else the computer name, upper case.</summary>
        Public Property Key() As String
            Get
                If m_Key Is Nothing Then
                    m_Key = If(Len(NICMAC) > 0, NICMAC, If(Len(SID) > 0, SID, ComputerName)).ToUpperInvariant
                End If
                Return m_Key
            End Get
            Set(ByVal value As String)
                m_Key = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' The products of a licence. A product it does not name reads as a summary with no seats and no
    ''' expiry (the list itself is not changed, so it still counts as unlicensed).
    ''' </summary>
    Public Class LicenseSummaryList
        Inherits Dictionary(Of ProductIds, SPI_LicenseSummary)
        Default Public Shadows ReadOnly Property Item(ByVal ProductId As ProductIds) As SPI_LicenseSummary
            Get
                Dim Summary As SPI_LicenseSummary = Nothing
                If TryGetValue(ProductId, Summary) Then Return Summary
                Return New SPI_LicenseSummary With {.Expiration = #1/1/1900#}
            End Get
        End Property
    End Class

    ''' <summary>Seats, expiry and usage of one product.</summary>
    Public Class SPI_LicenseSummary
        Public ActiveMachines As Dictionary(Of String, SPI_ActiveMachine)
        Public Servers As Integer
        Public Workstations As Integer
        Public TrialServers As Integer
        Public TrialWrksta As Integer
        Public UsedServers As Integer
        Public UsedWrksta As Integer
        Public UsedUndetermined As Integer
        Public Expiration As Date
        Public TempActivationDays As Integer
        Public ActivationRequired As Boolean
        Public LicOptions As Integer
        Public UpdatePending As Boolean
        Public Limit1Total As Long
        Public Limit1TotalCurrent As Long

        ''' <summary>The machine with this NIC MAC, else this SID, else this name; Nothing if none.</summary>
        Public Function FindActiveMachine(ByVal NICMAC As String, ByVal SID As String, ByVal ComputerName As String) As SPI_ActiveMachine
            If ActiveMachines Is Nothing Then Return Nothing
            For Pass As Integer = 0 To 2
                Dim Wanted As String = Choose(Pass + 1, NICMAC, SID, ComputerName)
                If Len(Wanted) = 0 Then Continue For
                For Each Machine As SPI_ActiveMachine In ActiveMachines.Values
                    Dim Have As String = Choose(Pass + 1, Machine.NICMAC, Machine.SID, Machine.ComputerName)
                    If String.Equals(Have, Wanted, StringComparison.OrdinalIgnoreCase) Then Return Machine
                Next
            Next
            Return Nothing
        End Function
    End Class

    ' The product's licence key (public half). Only licences signed with its private half load.
    Private Const LicenseKeyModulus As String = "kdxFEi5fEKWWv7laRoA+Q70xMZqZw4mDiUWRUmZ6cS1sonWjWdsSOEoPguGEOEnBawp9KpI17JVIHvMEm2bo/vm+qa5JFSBtu5nfLNRax6Rw1znlfF9BDkS5wgL68LiiYiVRxnQEiNjVZeOETAGgzaa2YLuYKMU6eZpXKQEUiRzQ32N8roa1kYm0SFv9ZIZeUU/prHkNUsBUP37BPBUwhoPnF3bFwwUeNpjDiOB6CPMn74e7SM06WbvRCZ1Np/vNercJvDwyjbwXyQ4c9hpujA2uKPEV3WB7sn/UAoqx9owHhMa99g0/TLOKV12FOecvCcxN+/KKwh+BxMnMZufMyQ=="
    Private Const LicenseKeyExponent As String = "AQAB"

    Private cSPI As SPICommon
    Private m_Summaries As New LicenseSummaryList
    Private m_Loaded As Boolean
    Private m_PrimaryXML As String = ""
    Private m_OrgId As Integer
    Private m_OrgName As String = ""
    Private m_PrimaryProductId As ProductIds

    Public Sub New(ByVal clsSPI As SPICommon)
        cSPI = clsSPI
    End Sub

    Public ReadOnly Property LicensedOrgId() As Integer
        Get
            Return m_OrgId
        End Get
    End Property

    Public ReadOnly Property LicensedOrgName() As String
        Get
            Return m_OrgName
        End Get
    End Property

    Public ReadOnly Property PrimaryProductId() As ProductIds
        Get
            Return m_PrimaryProductId
        End Get
    End Property

    ''' <summary>The products of the loaded licence; empty while no valid licence is loaded.</summary>
    Public ReadOnly Property LicenseSummaries() As LicenseSummaryList
        Get
            Return m_Summaries
        End Get
    End Property

    ''' <summary>
    ''' The summary of a product. A product the loaded licence does not name is added with no seats;
    ''' while no licence is loaded an empty summary is returned and the list stays empty.
    ''' </summary>
    Public ReadOnly Property LicenseSummary(ByVal ProductId As ProductIds) As SPI_LicenseSummary
        Get
            Dim Summary As SPI_LicenseSummary = Nothing
            If Not m_Summaries.TryGetValue(ProductId, Summary) Then
                Summary = New SPI_LicenseSummary
                If m_Loaded Then m_Summaries.Add(ProductId, Summary)
            End If
            Return Summary
        End Get
    End Property

    ''' <summary>The primary licence text as loaded (it cannot be rewritten without its signature).</summary>
    Public ReadOnly Property PrimaryLicenseXML() As String
        Get
            Return m_PrimaryXML
        End Get
    End Property

    ''' <summary>The usage data: every counted machine of every product.</summary>
    Public ReadOnly Property TempLicenseXML() As String
        Get
            Dim Root As New XElement("SPITempLicense")
            For Each Pair As KeyValuePair(Of ProductIds, SPI_LicenseSummary) In m_Summaries
                Dim Product As New XElement("Product", New XAttribute("Id", CInt(Pair.Key)), New XAttribute("Limit1TotalCurrent", Pair.Value.Limit1TotalCurrent))
                If Pair.Value.ActiveMachines IsNot Nothing Then
                    For Each M As SPI_ActiveMachine In Pair.Value.ActiveMachines.Values
                        Product.Add(New XElement("Machine", New XAttribute("Key", M.Key), New XAttribute("ComputerName", M.ComputerName & ""),
                            New XAttribute("SID", M.SID & ""), New XAttribute("NICMAC", M.NICMAC & ""), New XAttribute("ServerCount", M.ServerCount),
                            New XAttribute("WorkstationCount", M.WorkstationCount), New XAttribute("Expiration", M.Expiration.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)),
                            New XAttribute("FromTempLicense", M.FromTempLicense), New XAttribute("Flags", CInt(M.Flags)), New XAttribute("Limit1Current", M.Limit1Current)))
                    Next
                End If
                Root.Add(Product)
            Next
            Return New XDeclaration("1.0", "utf-8", Nothing).ToString & Root.ToString
        End Get
    End Property

    ''' <summary>
    ''' Loads a primary licence, or with IsTempLicense the usage data of the licence already loaded.
    ''' A primary licence that fails a check throws, and leaves no product licensed.
    ''' </summary>
    Public Sub LoadLicenseString(ByVal LicenseXML As String, Optional ByVal IsTempLicense As Boolean = False)
        If IsTempLicense Then
            If Not m_Loaded Then Throw New ApplicationException("No primary licence is loaded. ")
            MergeTempLicense(LicenseXML)
            Return
        End If
        Clear()
        Try
            LoadPrimary(LicenseXML)
        Catch ex As Exception
            Clear()
            If cSPI IsNot Nothing AndAlso cSPI.cSPILog IsNot Nothing Then cSPI.cSPILog.InsertMsg("Licence refused: " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>Takes the usage data kept from earlier runs; text that does not load is ignored.</summary>
    Public Sub CreateTempLicenseDB(ByVal TempXML As String)
        If Not m_Loaded OrElse Len(TempXML) = 0 Then Return
        Try
            MergeTempLicense(TempXML)
        Catch ex As XmlException
        End Try
    End Sub

    ''' <summary>
    ''' Ends a round of usage changes: UpdatePending comes back True when any product had changes (the
    ''' caller then writes TempLicenseXML), with the primary product's activated machines and the
    ''' temporary ones that still need activation.
    ''' </summary>
    Public Function SaveLicenseChanges(ByRef UpdatePending As Boolean, ByRef NumActivated As Integer, ByRef NumNeedActivation As Integer) As Boolean
        NumActivated = 0
        NumNeedActivation = 0
        For Each Summary As SPI_LicenseSummary In m_Summaries.Values
            If Summary.UpdatePending Then UpdatePending = True
            Summary.UpdatePending = False
        Next
        Dim Primary As SPI_LicenseSummary = Nothing
        If m_Summaries.TryGetValue(m_PrimaryProductId, Primary) AndAlso Primary.ActiveMachines IsNot Nothing Then
            For Each M As SPI_ActiveMachine In Primary.ActiveMachines.Values
                If M.ServerCount = 0 AndAlso M.WorkstationCount = 0 Then Continue For
                If M.FromPrimaryLicense Then
                    NumActivated += 1
                ElseIf M.FromTempLicense AndAlso Primary.ActivationRequired AndAlso (Primary.LicOptions And LicOption_IgnoreTempLicExpiration) = 0 Then
                    NumNeedActivation += 1
                End If
            Next
        End If
        Return UpdatePending
    End Function

    ''' <summary>
    ''' Online activation goes to the vendor's licence server, which is not part of the suite. This
    ''' stand-in always refuses: no machine is activated here.
    ''' </summary>
    Public Function ActivateLicenses(ByVal TempXML As String, ByRef ErrorMsg As String) As Boolean
        ErrorMsg = "The licence activation server cannot be reached. "
        Return False
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Clear()
    End Sub

    Private Sub Clear()
        m_Summaries.Clear()
        m_Loaded = False
        m_PrimaryXML = ""
        m_OrgId = 0
        m_OrgName = ""
        m_PrimaryProductId = 0
    End Sub

    Private Sub LoadPrimary(ByVal LicenseXML As String)
        Dim Doc As New XmlDocument With {.PreserveWhitespace = True, .XmlResolver = Nothing}
        Doc.LoadXml(LicenseXML)
        Dim Data As XmlElement = Doc.DocumentElement("License")
        Dim KeyNode As XmlElement = Doc.DocumentElement("PublicKey")
        Dim SignatureNode As XmlElement = Doc.DocumentElement("Signature")
        If Data Is Nothing OrElse KeyNode Is Nothing OrElse SignatureNode Is Nothing Then
            Throw New ApplicationException("The licence is not in the expected format. ")
        End If

        Using Rsa As New RSACryptoServiceProvider
            Rsa.FromXmlString(KeyNode.InnerText)
            If Not Rsa.VerifyData(Encoding.UTF8.GetBytes(Data.OuterXml), Convert.FromBase64String(SignatureNode.InnerText.Trim), HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1) Then
                Throw New ApplicationException("The licence signature is not valid. ")
            End If

            m_OrgId = CInt(Val(Data.GetAttribute("OrgId")))
            m_OrgName = Data.GetAttribute("OrgName")
            m_PrimaryProductId = CType(CInt(Val(Data.GetAttribute("PrimaryProductId"))), ProductIds)
            For Each Product As XmlElement In Data.GetElementsByTagName("Product")
                Dim Summary As New SPI_LicenseSummary With {
                    .Servers = CInt(Val(Product.GetAttribute("Servers"))),
                    .Workstations = CInt(Val(Product.GetAttribute("Workstations"))),
                    .TrialServers = CInt(Val(Product.GetAttribute("TrialServers"))),
                    .TrialWrksta = CInt(Val(Product.GetAttribute("TrialWrksta"))),
                    .Expiration = ReadDate(Product.GetAttribute("Expiration")),
                    .TempActivationDays = CInt(Val(Product.GetAttribute("TempActivationDays"))),
                    .ActivationRequired = ReadBool(Product.GetAttribute("ActivationRequired")),
                    .LicOptions = CInt(Val(Product.GetAttribute("LicOptions"))),
                    .Limit1Total = CLng(Val(Product.GetAttribute("Limit1Total"))),
                    .ActiveMachines = New Dictionary(Of String, SPI_ActiveMachine)}
                Dim ProductId As ProductIds = CType(CInt(Val(Product.GetAttribute("Id"))), ProductIds)
                If HasExpired(Summary.Expiration) Then
                    If ProductId = m_PrimaryProductId Then
                        Throw New ApplicationException(String.Format("The licence expired on {0}. ", Summary.Expiration.ToShortDateString))
                    End If
                    ' An expired add-on stays listed with no seats, so it shows as expired.
                    Summary.Servers = 0
                    Summary.Workstations = 0
                    Summary.TrialServers = 0
                    Summary.TrialWrksta = 0
                End If
                For Each MachineNode As XmlElement In Product.GetElementsByTagName("Machine")
                    Dim Machine As SPI_ActiveMachine = ReadMachine(MachineNode)
                    Machine.FromPrimaryLicense = True
                    Machine.Limit1 = CLng(Val(MachineNode.GetAttribute("Limit1")))
                    Dim Id As Guid
                    If Guid.TryParse(MachineNode.GetAttribute("ActivationId"), Id) Then Machine.ActivationId = Id
                    Summary.ActiveMachines(Machine.Key) = Machine
                Next
                CType(m_Summaries, Dictionary(Of ProductIds, SPI_LicenseSummary))(ProductId) = Summary
            Next
            If Not m_Summaries.ContainsKey(m_PrimaryProductId) Then
                Throw New ApplicationException("The licence names no primary product. ")
            End If

            Dim Key As RSAParameters = Rsa.ExportParameters(False)
            If Convert.ToBase64String(Key.Modulus) <> LicenseKeyModulus OrElse Convert.ToBase64String(Key.Exponent) <> LicenseKeyExponent Then
                Throw New ApplicationException("The licence is not signed with the product's licence key. ")
            End If
        End Using
        m_PrimaryXML = LicenseXML
        m_Loaded = True
    End Sub

    ''' <summary>
    ''' Adds the usage data to the loaded products. Machines of the primary licence keep their seats
    ''' and activation; others come in as temporary entries. Products the licence does not name are
    ''' skipped.
    ''' </summary>
    Private Sub MergeTempLicense(ByVal TempXML As String)
        If Len(TempXML) = 0 Then Return
        Dim Doc As New XmlDocument With {.XmlResolver = Nothing}
        Doc.LoadXml(TempXML)
        For Each Product As XmlElement In Doc.DocumentElement.GetElementsByTagName("Product")
            Dim Summary As SPI_LicenseSummary = Nothing
            If Not m_Summaries.TryGetValue(CType(CInt(Val(Product.GetAttribute("Id"))), ProductIds), Summary) Then Continue For
            Summary.Limit1TotalCurrent = CLng(Val(Product.GetAttribute("Limit1TotalCurrent")))
            If Summary.ActiveMachines Is Nothing Then Summary.ActiveMachines = New Dictionary(Of String, SPI_ActiveMachine)
            For Each MachineNode As XmlElement In Product.GetElementsByTagName("Machine")
                Dim Machine As SPI_ActiveMachine = ReadMachine(MachineNode)
                Dim Known As SPI_ActiveMachine = Nothing
                If Summary.ActiveMachines.TryGetValue(Machine.Key, Known) AndAlso Known.FromPrimaryLicense Then
                    Known.Flags = Machine.Flags
                    Known.Limit1Current = Machine.Limit1Current
                    If Len(Known.SID) = 0 Then Known.SID = Machine.SID
                    If Len(Known.NICMAC) = 0 Then Known.NICMAC = Machine.NICMAC
                Else
                    Machine.FromTempLicense = ReadBool(MachineNode.GetAttribute("FromTempLicense"))
                    Summary.ActiveMachines(Machine.Key) = Machine
                End If
            Next
        Next
    End Sub

    Private Shared Function ReadMachine(ByVal Node As XmlElement) As SPI_ActiveMachine
        Dim Machine As New SPI_ActiveMachine With {
            .ComputerName = Node.GetAttribute("ComputerName"),
            .SID = Node.GetAttribute("SID"),
            .NICMAC = Node.GetAttribute("NICMAC"),
            .ServerCount = CInt(Val(Node.GetAttribute("ServerCount"))),
            .WorkstationCount = CInt(Val(Node.GetAttribute("WorkstationCount"))),
            .Expiration = ReadDate(Node.GetAttribute("Expiration")),
            .Flags = CType(CInt(Val(Node.GetAttribute("Flags"))), Activations_Flags),
            .Limit1Current = CLng(Val(Node.GetAttribute("Limit1Current")))}
        If Len(Node.GetAttribute("Key")) > 0 Then Machine.Key = Node.GetAttribute("Key")
        Return Machine
    End Function

    Private Shared Function ReadDate(ByVal Text As String) As Date
        Dim Result As Date
        If Date.TryParseExact(Text, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, Result) Then Return Result
        Return Date.MinValue
    End Function

    Private Shared Function ReadBool(ByVal Text As String) As Boolean
        Return String.Equals(Text, "true", StringComparison.OrdinalIgnoreCase) OrElse Text = "1"
    End Function

    ''' <summary>1/1/1900, dates from 8/15/2089 and no date at all mean "never expires".</summary>
    Private Shared Function HasExpired(ByVal Expiration As Date) As Boolean
        If Expiration = Date.MinValue OrElse Expiration = #1/1/1900# OrElse Expiration >= #8/15/2089# Then Return False
        Return Expiration <= Date.Today
    End Function
End Class
