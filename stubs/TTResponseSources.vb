' Stand-in for Turning.TTResponseSources, the response devices library (receivers and clicker devices).
' No receiver is attached here: HasReceiverLicense is always False and no licence is ever reported.
Namespace Turning.TTResponseSources

    Public Class TTResponseSource
        Public ReadOnly Property ChannelManager As New TTChannelManager
        ' Whether the web response service is connected; settable for examples and tests.
        Public Property RWWConnected As Boolean

        ' Device events are raised on the thread of this control.
        Public Sub ChangeSyncSource(control As Control)
            ChannelManager.SyncControl = control
        End Sub
    End Class

    Public Class TTChannelManager
        Public Event DevicesChanged()
        Friend SyncControl As Control

        Public Sub RaiseDevicesChanged()
            If SyncControl IsNot Nothing AndAlso SyncControl.InvokeRequired Then
                SyncControl.Invoke(New MethodInvoker(AddressOf RaiseDevicesChanged))
            Else
                RaiseEvent DevicesChanged()
            End If
        End Sub

        Public ReadOnly Property HasReceiverLicense As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property LicensedReceiver As String
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property ReceiverLicense As TTReceiverLicense
            Get
                Return Nothing
            End Get
        End Property

        ' No receiver holds a licence, so there is none to downgrade.
        Public Sub DowngradeLicense(receiver As String)
        End Sub
    End Class

    Public Class TTReceiverLicense
        Public Property Expiration As Date
    End Class

End Namespace
