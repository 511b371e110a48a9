' Numbers workflow permissions zero to seven; the last four are Tab-suffixed counterparts of the
' first four.
Namespace Security

    Public Enum WorkFlowPermission
        View = 0
        Edit = 1
        Submit = 2
        Aprove = 3
        ViewTab = 4
        EditTab = 5
        SubmitTab = 6
        ApproveTab = 7
    End Enum

End Namespace
