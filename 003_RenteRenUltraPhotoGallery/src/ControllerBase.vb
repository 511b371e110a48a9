' Captures the current portal settings, current user and HTTP server utility once, at
' construction, for derived controllers to use, and keeps a stack of error messages that derived
' classes add to with Push. The two read-only properties drain that stack, so reading an error
' removes it.
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Entities.Users
Imports System.Web

Public class ControllerBase

#Region " Protected Members "

	Protected portalSettings As PortalSettings
	Protected userInfo As UserInfo
	Protected contextServer As HttpServerUtility
	Protected passedUserInfo As Boolean = False

#End Region

#Region " Private Properties "

	Private _errorStack As Stack
	Private Property ErrorStack() As Stack
		Get
			if _errorStack Is Nothing then
				_errorStack = new Stack
			End If
			return _errorStack
		End Get
		Set
			_errorStack = value
		End Set
	End Property

#End Region

#Region " Constructor "

	''' <summary>
	''' Any failure here is swallowed, so outside a request context (where HttpContext.Current is
	''' Nothing) some of the three fields stay Nothing.
	''' </summary>
	Public Sub New()
		Try
			portalSettings = PortalController.GetCurrentPortalSettings
			userInfo = UserController.GetCurrentUserInfo ()
			contextServer = HttpContext.Current.Server
		Catch ex As Exception
		End Try
	End Sub

#End Region

#Region " Protected Methods "

	Protected Sub Push( ByVal message as string )
		' Empty messages are never stacked, which keeps the empty-string stop in AllErrorMessages
		' from triggering on pushed values.
		if message = "" then
			exit sub
		end if
		' Add to the stack.
		ErrorStack.Push( message )
	End Sub

#End Region

#Region " Public Methods "

	''' <summary>
	''' Reading this property pops the most recent message, so a second read returns the one pushed
	''' before it, or "" once the stack is empty.
	''' </summary>
	Public ReadOnly Property LastErrorMessage() as string
		Get
			if ErrorStack.Count > 0 then
				return Cstr( ErrorStack.Pop )
			end if
			return ""
		End Get
	End Property

	Public ReadOnly Property AllErrorMessages() as string
		Get
			dim message as string = ""
			' Drains the stack newest first, joining with CRLF; pushes "a" then "b" read back as
			' "b" & vbCrLf & "a", and the stack is left empty.
			while ErrorStack.Count > 0 AndAlso CStr( ErrorStack.Peek()) <> ""
				if message <> "" then
					message &= vbCrLf
				end if
				message &= CStr( ErrorStack.Pop() )
			end while
			return message
		End Get
	End Property


#End Region

End Class
