' Sends a numeric request to a remoting server on the local machine over TCP. Call registers a
' temporary TCP channel, gets an IClientObject proxy at the address from LoadAddress, calls
' Request with the parameter as Int64, and then unregisters the channel. LoadAddress reads
' portNumber from app settings and falls back to 8085 on any error.
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports ECRIS.Comm.Remoting
Imports System.Collections


Public Class WseConnect

    Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Private Const DefaultPort As Integer = 8085 'default port value

    ''' <summary>
    ''' borrow port number from requestrouter config file
    ''' </summary>
    Private ReadOnly Property PortNumber() As String
        Get
            ' A missing key makes AppSettings return Nothing, so ToString throws; LoadAddress
            ' catches this.
            Dim param As String = System.Configuration.ConfigurationManager.AppSettings("portNumber").ToString
            Return param
        End Get
    End Property

    ''' <summary>
    ''' Calls wse server connector
    ''' </summary>
    Public Sub [Call](ByVal param As String)

        Dim chnl As TcpChannel = Nothing
        Dim registered As Boolean = False
        Try
            Dim props As IDictionary = New Hashtable
            ' The channel name comes from param, so a second registration under the same name
            ' would fail while the first is still registered.
            props("name") = "tcp_" & param.ToString

            chnl = New TcpChannel(props, Nothing, Nothing)
            ChannelServices.RegisterChannel(chnl, False)
            ' Finally unregisters the channel only when this call actually registered it.
            registered = True

            Dim obj As IClientObject = CType(Activator.GetObject(GetType(IClientObject), LoadAddress()), IClientObject)
            If obj Is Nothing Then
                log.Error("Could not locate server")
            Else
                ' A non-numeric param throws here; the error is logged and rethrown, and the
                ' channel is still unregistered.
                obj.Request(Convert.ToInt64(param))
            End If
        Catch ex As Exception
            log.Error("Method: Call() Unhandled exception: " & ex.Message, ex)
            Throw ex
        Finally
            If registered Then
                System.Runtime.Remoting.Channels.ChannelServices.UnregisterChannel(chnl)
            End If
            chnl = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Load wse address
    ''' </summary>
    Private Function LoadAddress() As String
        Dim rt As String = String.Empty
        Try
            rt = String.Format("tcp://localhost:{0}/Remoter", Convert.ToInt32(PortNumber))
        Catch ex As Exception 'use default
            log.Error("Method: LoadAddress() unhandled error occured using default port value: " & ex.Message, ex)
            rt = String.Format("tcp://localhost:{0}/Remoter", DefaultPort)
        End Try
        Return rt
    End Function

End Class
