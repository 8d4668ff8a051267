' Declares the WCF contract for the snapshot service: two request-reply calls that return a path,
' and one fire-and-forget notice.
Imports System.ServiceModel

<ServiceContract(Namespace:="http://www.bravador.com")> _
Public Interface ISPIVss
    <OperationContract()> Function GetLatestSnapshotPath(ByVal VolPath As String) As String
    <OperationContract()> Function ForceNewSnapshot(ByVal VolPath As String) As String
    <OperationContract(IsOneWay:=True)> Sub SnapshotInUse(ByVal SnapshotPath As String)
End Interface
