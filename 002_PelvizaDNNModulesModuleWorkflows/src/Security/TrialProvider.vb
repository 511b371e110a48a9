' Supplies this module's trial settings: GetTrialConfigInfo wraps the constants below and the
' module name from Constants.Business in a new TrialConfigInfo on each call, with trial mode off.
Imports Pelviza.DNN.Security.Trial

Namespace Security

    Public Class TrialProvider
        Implements ITrialProvider

        Const IS_TRIAL As Boolean = False

        Const ENCRYPTION_KEY As String = "ENCRYPTION_KEY_PLACEHOLDER"

        Const DURATION As Integer = 30


        Public Function GetTrialConfigInfo() As Pelviza.DNN.Security.Trial.TrialConfigInfo Implements Pelviza.DNN.Security.Trial.ITrialProvider.GetTrialConfigInfo
            Return New TrialConfigInfo(IS_TRIAL, Constants.Business.ConstModuleName, TrialLimitation.Functionalities, ENCRYPTION_KEY, DURATION)
        End Function
    End Class
End Namespace
