Namespace My

    ''' <summary>
    ''' The settings' properties; the class's instance and auto-save are in MySettings.Designer.vb.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property AppLocation() As Global.System.Drawing.Point
            Get
                Return CType(Me("AppLocation"), Global.System.Drawing.Point)
            End Get
            Set(ByVal value As Global.System.Drawing.Point)
                Me("AppLocation") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property AppMaximized() As Boolean
            Get
                Return CType(Me("AppMaximized"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("AppMaximized") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property AppSize() As Global.System.Drawing.Size
            Get
                Return CType(Me("AppSize"), Global.System.Drawing.Size)
            End Get
            Set(ByVal value As Global.System.Drawing.Size)
                Me("AppSize") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property Details1Colour() As Global.System.Drawing.Color
            Get
                Return CType(Me("Details1Colour"), Global.System.Drawing.Color)
            End Get
            Set(ByVal value As Global.System.Drawing.Color)
                Me("Details1Colour") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property Details2Colour() As Global.System.Drawing.Color
            Get
                Return CType(Me("Details2Colour"), Global.System.Drawing.Color)
            End Get
            Set(ByVal value As Global.System.Drawing.Color)
                Me("Details2Colour") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property Details3Colour() As Global.System.Drawing.Color
            Get
                Return CType(Me("Details3Colour"), Global.System.Drawing.Color)
            End Get
            Set(ByVal value As Global.System.Drawing.Color)
                Me("Details3Colour") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property Details4Colour() As Global.System.Drawing.Color
            Get
                Return CType(Me("Details4Colour"), Global.System.Drawing.Color)
            End Get
            Set(ByVal value As Global.System.Drawing.Color)
                Me("Details4Colour") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property Details5Colour() As Global.System.Drawing.Color
            Get
                Return CType(Me("Details5Colour"), Global.System.Drawing.Color)
            End Get
            Set(ByVal value As Global.System.Drawing.Color)
                Me("Details5Colour") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property Details6Colour() As Global.System.Drawing.Color
            Get
                Return CType(Me("Details6Colour"), Global.System.Drawing.Color)
            End Get
            Set(ByVal value As Global.System.Drawing.Color)
                Me("Details6Colour") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property Details7Colour() As Global.System.Drawing.Color
            Get
                Return CType(Me("Details7Colour"), Global.System.Drawing.Color)
            End Get
            Set(ByVal value As Global.System.Drawing.Color)
                Me("Details7Colour") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property Details8Colour() As Global.System.Drawing.Color
            Get
                Return CType(Me("Details8Colour"), Global.System.Drawing.Color)
            End Get
            Set(ByVal value As Global.System.Drawing.Color)
                Me("Details8Colour") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property Details9Colour() As Global.System.Drawing.Color
            Get
                Return CType(Me("Details9Colour"), Global.System.Drawing.Color)
            End Get
            Set(ByVal value As Global.System.Drawing.Color)
                Me("Details9Colour") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property MenuColour() As Global.System.Drawing.Color
            Get
                Return CType(Me("MenuColour"), Global.System.Drawing.Color)
            End Get
            Set(ByVal value As Global.System.Drawing.Color)
                Me("MenuColour") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property MRUList1() As String
            Get
                Return CType(Me("MRUList1"), String)
            End Get
            Set(ByVal value As String)
                Me("MRUList1") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property MRUList2() As String
            Get
                Return CType(Me("MRUList2"), String)
            End Get
            Set(ByVal value As String)
                Me("MRUList2") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property MRUList3() As String
            Get
                Return CType(Me("MRUList3"), String)
            End Get
            Set(ByVal value As String)
                Me("MRUList3") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property MRUList4() As String
            Get
                Return CType(Me("MRUList4"), String)
            End Get
            Set(ByVal value As String)
                Me("MRUList4") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property MRUList5() As String
            Get
                Return CType(Me("MRUList5"), String)
            End Get
            Set(ByVal value As String)
                Me("MRUList5") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property MRUList6() As String
            Get
                Return CType(Me("MRUList6"), String)
            End Get
            Set(ByVal value As String)
                Me("MRUList6") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property MRUList7() As String
            Get
                Return CType(Me("MRUList7"), String)
            End Get
            Set(ByVal value As String)
                Me("MRUList7") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property MRUList8() As String
            Get
                Return CType(Me("MRUList8"), String)
            End Get
            Set(ByVal value As String)
                Me("MRUList8") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property MRUList9() As String
            Get
                Return CType(Me("MRUList9"), String)
            End Get
            Set(ByVal value As String)
                Me("MRUList9") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property MRUList10() As String
            Get
                Return CType(Me("MRUList10"), String)
            End Get
            Set(ByVal value As String)
                Me("MRUList10") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property PopupMenuStyle() As String
            Get
                Return CType(Me("PopupMenuStyle"), String)
            End Get
            Set(ByVal value As String)
                Me("PopupMenuStyle") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property PrimaryTitleBarColour() As Global.System.Drawing.Color
            Get
                Return CType(Me("PrimaryTitleBarColour"), Global.System.Drawing.Color)
            End Get
            Set(ByVal value As Global.System.Drawing.Color)
                Me("PrimaryTitleBarColour") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property ReportTitle() As String
            Get
                Return CType(Me("ReportTitle"), String)
            End Get
            Set(ByVal value As String)
                Me("ReportTitle") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property RowColour() As Global.System.Drawing.Color
            Get
                Return CType(Me("RowColour"), Global.System.Drawing.Color)
            End Get
            Set(ByVal value As Global.System.Drawing.Color)
                Me("RowColour") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property SecondaryTitleBarColour() As Global.System.Drawing.Color
            Get
                Return CType(Me("SecondaryTitleBarColour"), Global.System.Drawing.Color)
            End Get
            Set(ByVal value As Global.System.Drawing.Color)
                Me("SecondaryTitleBarColour") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property ShowTipOfTheDay() As Boolean
            Get
                Return CType(Me("ShowTipOfTheDay"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ShowTipOfTheDay") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property StartUpImage() As String
            Get
                Return CType(Me("StartUpImage"), String)
            End Get
            Set(ByVal value As String)
                Me("StartUpImage") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property TaskBarStyle() As String
            Get
                Return CType(Me("TaskBarStyle"), String)
            End Get
            Set(ByVal value As String)
                Me("TaskBarStyle") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property ToolBarStyle() As String
            Get
                Return CType(Me("ToolBarStyle"), String)
            End Get
            Set(ByVal value As String)
                Me("ToolBarStyle") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property ThumbnailSelectionColour() As Global.System.Drawing.Color
            Get
                Return CType(Me("ThumbnailSelectionColour"), Global.System.Drawing.Color)
            End Get
            Set(ByVal value As Global.System.Drawing.Color)
                Me("ThumbnailSelectionColour") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
        Public Property AddRecordsFolderImage() As Boolean
            Get
                Return CType(Me("AddRecordsFolderImage"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("AddRecordsFolderImage") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property MenuStyle() As String
            Get
                Return CType(Me("MenuStyle"), String)
            End Get
            Set(ByVal value As String)
                Me("MenuStyle") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property SenderEmailAddress() As String
            Get
                Return CType(Me("SenderEmailAddress"), String)
            End Get
            Set(ByVal value As String)
                Me("SenderEmailAddress") = value
            End Set
        End Property
    End Class


End Namespace
