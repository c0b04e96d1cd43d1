Public Class PhoneParams

#Region "Classes"

    ''' <summary>
    ''' A scheme's provisioning parameter; none of its members is called here.
    ''' </summary>
    Public Class AprParam
    End Class

#End Region 'Classes

End Class
