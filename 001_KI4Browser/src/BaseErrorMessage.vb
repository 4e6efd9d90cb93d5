'''--------------------------------------------------------------------------------------------------------
''' <summary>The BaseErrorMessage holds one error of the application: a text made from a resource
''' format and its values, shown to the user in a message box.</summary>
''' <remarks></remarks>
Public Class BaseErrorMessage

    Private m_sError As String = String.Empty

    Public Sub ClearError()
        m_sError = String.Empty
    End Sub

    '''--------------------------------------------------------------------------------------------------------
    ''' <summary>Sets the error from a resource format, e.g. errMissingUrlForCommandLineArgumentX, and
    ''' the values for its placeholders.</summary>
    ''' <remarks></remarks>
    Public Sub SetError(ByVal sFormat As String, ByVal ParamArray aValues() As String)
        m_sError = String.Format(sFormat, aValues)
    End Sub

    Public ReadOnly Property HasAnError() As Boolean
        Get
            Return m_sError.Length > 0
        End Get
    End Property

    Public Sub ShowError()
        MsgBox(m_sError, MsgBoxStyle.Exclamation)
    End Sub

End Class
