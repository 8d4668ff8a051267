Imports Xunit

Public Class Smoke
	<Fact>
	Public Sub Harness_Runs()
		Assert.True(True)
	End Sub
End Class
