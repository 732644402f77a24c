''' <summary>
''' VB6's Screen and App objects for the migrated forms and classes, and the start-up hook of the
''' VB6 support library.
''' </summary>
Friend Module VisualBasic6_Support

    Friend Class Screen6
        ''' <summary>Width of the primary screen in pixels.</summary>
        Friend Shared ReadOnly Property Width As Integer
            Get
                Return System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
            End Get
        End Property

        ''' <summary>Height of the primary screen in pixels.</summary>
        Friend Shared ReadOnly Property Height As Integer
            Get
                Return System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height
            End Get
        End Property
    End Class

    Friend Class App6
        Friend Shared ReadOnly Property Major As Integer
            Get
                Return GetType(App6).Assembly.GetName().Version.Major
            End Get
        End Property

        Friend Shared ReadOnly Property Minor As Integer
            Get
                Return GetType(App6).Assembly.GetName().Version.Minor
            End Get
        End Property
    End Class

    ''' <summary>Called by each class before first use; the VB6 support library here needs no set-up.</summary>
    Friend Sub EnsureVB6LibraryInitialization()
    End Sub

End Module
