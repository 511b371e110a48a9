' Accessors of GlbControlBase that its subclasses call: other names of the module-setting indexer.
Partial Public Class GlbControlBase

    ''' <summary>A module setting by its key ("" when unset); setting it saves it.</summary>
    Public Property Setting(ByVal key As String) As String
        Get
            Return ModuleSetting(key)
        End Get
        Set(ByVal value As String)
            ModuleSetting(key) = value
        End Set
    End Property

    ''' <summary>A module setting by its key (Nothing when unset), as DNN's Settings table gives it; setting it saves it.</summary>
    Public Overloads Property Settings(ByVal key As String) As String
        Get
            Return CType(MyBase.Settings(key), String)
        End Get
        Set(ByVal value As String)
            ModuleSetting(key) = value
        End Set
    End Property

End Class
