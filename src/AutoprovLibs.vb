Public Class AutoprovLibs

    Public Class v1

        Public Class JugglerLicenser

#Region "Methods"

            ''' <summary>
            ''' The license key without the dashes and spaces of its formatting, upper case.
            ''' </summary>
            Public Shared Function GetClearCode(code As String) As String
                Return UCase(Replace(Replace(code, "-", ""), " ", ""))
            End Function

#End Region 'Methods

        End Class

    End Class

    Public Class v2

        Public Class Structures

            Public Class DB

                ''' <summary>
                ''' A row of the schemes table; a new one is the empty scheme.
                ''' </summary>
                Public Class Scheme
                    Public GUID As String = ""
                    Public validUntil As Date
                End Class

            End Class

        End Class

    End Class

End Class
