' Replacement (stand-in) for Un4seen Bass.Net: the BassNet class. Registration takes the e-mail
' and key a caller hands over and checks nothing; this replacement needs no key.
Namespace Un4seen.Bass

    Public NotInheritable Class BassNet

        Private Sub New()
        End Sub

        Private Shared _eMail As String = ""

        ''' <summary>Accepts any e-mail and key. Nothing is checked and no key is produced.</summary>
        Public Shared Sub Registration(eMail As String, registrationKey As String)
            _eMail = If(eMail, "")
        End Sub

        ''' <summary>The e-mail given to the last Registration call.</summary>
        Friend Shared ReadOnly Property RegisteredEMail As String
            Get
                Return _eMail
            End Get
        End Property
    End Class

End Namespace
