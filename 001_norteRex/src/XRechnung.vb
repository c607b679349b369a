Partial Public Class XRechnung
    Implements IDisposable

    ' Dient zur Erkennung redundanter Aufrufe.
    Private disposedValue As Boolean = False        ' Ermittelt, ob Objekt bereits freigegeben wurde.

    ''' <summary>
    ''' Dispose-Methode - Ressourcen freigeben.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Nothing is released here, so repeated calls only set the flag again.
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "


    ''' <summary>
    ''' Dispose-Methode - Ressourcen freigeben.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Passing True marks a call from user code rather than from a finalizer.
        Dispose(True)

        ' Dispose() has been called by the user. Unregister 
        ' this instance from the finalization queue to prevent 
        ' a finalizer thread from calling Dispose() for a second
        ' time.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
