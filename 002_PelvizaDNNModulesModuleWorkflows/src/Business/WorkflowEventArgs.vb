Namespace Business

    ''' <summary>
    ''' A workflow action asked for by a user: what (Action), on what (WorkflowTarget), in which
    ''' language, raising which version field, how the content is edited, and the user's comment.
    ''' </summary>
    Public Class WorkflowEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' The defaults describe a minor change of module content, not localized. A handler getting
        ''' new args with nothing set sees these values.
        ''' </summary>
        Private _Action As WorkflowAction = WorkflowAction.Change
        Private _WorkflowTarget As WorkflowTarget = WorkflowTarget.Modules
        Private _LocalizationMode As LocalizationMode = LocalizationMode.NonLocalized
        ''' <summary>
        ''' Starts as an empty string rather than Nothing, so reading it before a locale is chosen
        ''' gives no null.
        ''' </summary>
        Private _SelectedLocale As String = ""
        ''' <summary>
        ''' Minor unless the caller asks for another version field.
        ''' </summary>
        Private _Version As VersionField = VersionField.Minor
        ''' <summary>
        ''' EditModule by default. CloneModule copies content for every mode except AddContent.
        ''' </summary>
        Private _EditMode As EditContentMode = EditContentMode.EditModule
        ''' <summary>
        ''' Created with the args, so Comment is not Nothing unless a caller sets it to Nothing.
        ''' </summary>
        Private _Comment As New CommentInfo

        Public Property Action() As WorkflowAction
            Get
                Return _Action
            End Get
            Set(ByVal value As WorkflowAction)
                _Action = value
            End Set
        End Property

        Public Property WorkflowTarget() As WorkflowTarget
            Get
                Return _WorkflowTarget
            End Get
            Set(ByVal value As WorkflowTarget)
                _WorkflowTarget = value
            End Set
        End Property

        Public Property LocalizationMode() As LocalizationMode
            Get
                Return _LocalizationMode
            End Get
            Set(ByVal value As LocalizationMode)
                _LocalizationMode = value
            End Set
        End Property

        Public Property SelectedLocale() As String
            Get
                Return _SelectedLocale
            End Get
            Set(ByVal value As String)
                _SelectedLocale = value
            End Set
        End Property

        Public Property Version() As VersionField
            Get
                Return _Version
            End Get
            Set(ByVal value As VersionField)
                _Version = value
            End Set
        End Property

        Public Property EditMode() As EditContentMode
            Get
                Return _EditMode
            End Get
            Set(ByVal value As EditContentMode)
                _EditMode = value
            End Set
        End Property

        Public Property Comment() As CommentInfo
            Get
                Return _Comment
            End Get
            Set(ByVal value As CommentInfo)
                ' Accepts Nothing, which would undo the guarantee of the field's initializer.
                _Comment = value
            End Set
        End Property

    End Class

End Namespace
