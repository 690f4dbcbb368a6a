' Holds the parts of one outgoing mail message: sender, subject, body and character set as
' strings, and the To, CC, BCC and attachment lists as DataClass containers. Each list is created
' on the first read of its property, so callers can add entries straight away and the property
' never returns Nothing. The character set defaults to iso-2022-jp, the common encoding for
' Japanese mail.
Namespace BelvoRo.VB
Public Class SmtpMailMessageClass
    Private mFrom As String
    Private mTo As DataClass
    Private mCC As DataClass
    Private mBCC As DataClass
    Private mAttachments As DataClass
    Private mSubject As String
    Private mBody As String
    Private mCharSet As String = "iso-2022-jp"

    Public Property From() As String
        Get
            From = mFrom
        End Get
        Set(ByVal value As String)
            mFrom = value
        End Set
    End Property
    Public ReadOnly Property [To]() As DataClass
        Get
            ' Created on first access and then reused; CC, BCC and Attachments follow the same
            ' pattern.
            If mTo Is Nothing Then
                mTo = New DataClass
            End If
            [To] = mTo
        End Get
    End Property
    Public ReadOnly Property CC() As DataClass
        Get
            If mCC Is Nothing Then
                mCC = New DataClass
            End If
            CC = mCC
        End Get
    End Property
    Public ReadOnly Property BCC() As DataClass
        Get
            If mBCC Is Nothing Then
                mBCC = New DataClass
            End If
            BCC = mBCC
        End Get
    End Property
    Public ReadOnly Property Attachments() As DataClass
        Get
            If mAttachments Is Nothing Then
                mAttachments = New DataClass
            End If
            Attachments = mAttachments
        End Get
    End Property
    Public Property Subject() As String
        Get
            Subject = mSubject
        End Get
        Set(ByVal value As String)
            mSubject = value
        End Set
    End Property
    Public Property Body() As String
        Get
            Body = mBody
        End Get
        Set(ByVal value As String)
            mBody = value
        End Set
    End Property
    Public Property CharSet() As String
        Get
            CharSet = mCharSet
        End Get
        Set(ByVal value As String)
            mCharSet = value
        End Set
    End Property

    ''' <summary>
    ''' Empties and releases the three recipient lists; Attachments, Subject and Body are left as
    ''' they are, and the next read of To, CC or BCC creates a new empty list.
    ''' </summary>
    Private Sub Terminate()
        If mTo IsNot Nothing Then mTo.Clear()
        mTo = Nothing
        If mCC IsNot Nothing Then mCC.Clear()
        mCC = Nothing
        If mBCC IsNot Nothing Then mBCC.Clear()
        mBCC = Nothing
    End Sub
End Class

End Namespace
