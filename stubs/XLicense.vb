' Stand-in for the server's own licence, which is not part of this project: no licence, key or
' reader exists here, and nothing turns Licensing on, so the license page answers FeatureDisabled.
Partial Public Class HelpersAutoprov

    Public Class XLicense

        Public Class Lic
            Public ReadOnly Licensing As New Feature
        End Class

        Public Class Feature
            Public ReadOnly Enabled As Boolean
        End Class

    End Class

End Class
