' Keeps a per-module StatusType in the ASP.NET session. The session key joins the module-name
' constant, the target-module constant and the module ID, and Published is returned when nothing
' is stored.
Imports Pelviza.DNN.Modules.ModuleWorkflows.Business

#Region "Object for handling Session each callContext "

Public Class SessionContext

    Public Shared Property CurrentState(ByVal TargetModuleId As Integer) As StatusType
        Get
            Dim status As StatusType = StatusType.Published

            If Not System.Web.HttpContext.Current Is Nothing Then

                Dim statusSessionName As String = Constants.Business.ConstModuleName + "-" + Constants.Http.TargetModuleId + "-" + CStr(TargetModuleId)

                If Not System.Web.HttpContext.Current.Session Is Nothing Then

                    ' A missing or empty entry yields Published, as does any call made outside a
                    ' request or without a session. A stored value converts through CInt back to
                    ' the enum.
                    If Not String.IsNullOrEmpty(CStr(System.Web.HttpContext.Current.Session.Item(statusSessionName))) Then
                        status = CType(CInt(System.Web.HttpContext.Current.Session.Item(statusSessionName)), StatusType)
                    End If
                End If

            End If

            Return status
        End Get
        Set(ByVal value As StatusType)
            If Not System.Web.HttpContext.Current Is Nothing Then
                Dim statusSessionName As String = Constants.Business.ConstModuleName + "-" + Constants.Http.TargetModuleId + "-" + CStr(TargetModuleId)
                If Not System.Web.HttpContext.Current.Session Is Nothing Then
                    ' Session.Add overwrites an existing entry of the same name. Without a request
                    ' or a session, the value is silently dropped.
                    System.Web.HttpContext.Current.Session.Add(statusSessionName, value)
                End If

            End If

        End Set
    End Property

End Class

#End Region
