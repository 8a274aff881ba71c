' Wraps the base estimate factory so that an estimate it returns gets a frmEstimate attached the
' first time it is retrieved. One shared factory instance is kept. Every form it creates receives
' the estimateHandler given on the first GetFactory call.
Imports QDAPI
Imports LorsaTroAPI

Namespace Quick_Devis.NET
Public Class EstimateWithFrmFactory
	Inherits QDVUserAPI.InternalEstimateFactory

	Private estimateHandler As clEstimateHandler = Nothing


	Private Sub New(qdvApi As Common)
		MyBase.New(qdvApi)


	End Sub
	Shared existingInstance As EstimateWithFrmFactory = Nothing
	''' <summary>
	''' Only the first call creates the instance. Later calls return it unchanged and ignore their
	''' internalApi and estimateHandler arguments.
	''' </summary>
	Public Shared Function GetFactory(internalApi As Common, estimateHandler As clEstimateHandler) As EstimateWithFrmFactory
		If existingInstance Is Nothing Then
			existingInstance = New EstimateWithFrmFactory(internalApi)
			existingInstance.estimateHandler = estimateHandler
		End If


		Return existingInstance
	End Function

	Protected Overrides Function GetEstimate(file As String, forReadOnly As Boolean) As QDAPI.Estimate
		Dim estimate = MyBase.GetEstimate(File:=file, forReadOnly:=forReadOnly)
		' A form is built only when the estimate has none, so repeated retrievals reuse it.
		' Reindexing follows the estimate's MustReindex flag.
		If estimate._InterfaceFrmEstimate Is Nothing Then
			Dim newEstimateForm As frmEstimate = Nothing
			Common.SendInfoToWebClient("Creating New FrmEstimate")

			newEstimateForm = New frmEstimate(QdvApi, Nothing, estimate, estimate.UserProfile, estimateHandler)
			Common.SendInfoToWebClient("Initializing from scratch (must reindex)")
			newEstimateForm.InitializeFromScratch(estimate.MustReindex, False)
			estimate._InterfaceFrmEstimate = newEstimateForm

		End If
		Return estimate
	End Function

End Class
End Namespace
