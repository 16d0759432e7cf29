Namespace My

    Partial Friend NotInheritable Class MySettings

        ''' <summary>
        ''' Site paths of RecentlyUsedPathList.
        ''' </summary>
        <Global.System.Configuration.UserScopedSettingAttribute()> _
        Public Property RecentlyUsedPaths() As Global.System.Collections.Specialized.StringCollection
            Get
                ' Reads the user-scoped value by its setting name; CType passes Nothing through,
                ' and RecentlyUsedPathList.Remove treats a Nothing collection as nothing listed.
                Return CType(Me("RecentlyUsedPaths"), Global.System.Collections.Specialized.StringCollection)
            End Get
            Set(ByVal value As Global.System.Collections.Specialized.StringCollection)
                ' Replacing the collection changes only the in-memory settings until
                ' My.Settings.Save is called.
                Me("RecentlyUsedPaths") = value
            End Set
        End Property
    End Class
End Namespace
