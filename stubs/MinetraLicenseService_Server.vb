' Stand-in for the MINETRA licence web service (SOAP server, the service that
' LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer.CLS_LicenseServiceProxy calls): a licence server
' on 127.0.0.1 at the address given (the caller's setting). It refuses every request with a SOAP fault.
Namespace MinetraLicenseServer

    Public Class CLS_LicenseServer
        Implements IDisposable

        Private ReadOnly Listener As New System.Net.HttpListener

        ''' <summary>Listens at Address, which must be on 127.0.0.1.</summary>
        Public Sub New(ByVal Address As String)
            Dim Uri As New Uri(Address)
            If Uri.Host <> "127.0.0.1" Then Throw New ArgumentException("La direccion debe estar en 127.0.0.1: " & Address)
            Listener.Prefixes.Add(Uri.GetLeftPart(UriPartial.Authority) & "/")
            Listener.Start()
            Listener.BeginGetContext(AddressOf Refuse, Nothing)
        End Sub

        Private Sub Refuse(ByVal Result As IAsyncResult)
            Dim Context As System.Net.HttpListenerContext
            Try
                Context = Listener.EndGetContext(Result)
                Listener.BeginGetContext(AddressOf Refuse, Nothing)
            Catch
                Return ' the listener was closed
            End Try
            Using Reader As New System.IO.StreamReader(Context.Request.InputStream)
                Reader.ReadToEnd()
            End Using
            Dim Fault As String = "<?xml version=""1.0"" encoding=""utf-8""?>" &
                "<soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body><soap:Fault>" &
                "<faultcode>soap:Client</faultcode><faultstring>Licencia rechazada: el servicio de licencias no acepta " &
                System.Security.SecurityElement.Escape(Context.Request.Headers("SOAPAction")) & "</faultstring>" &
                "</soap:Fault></soap:Body></soap:Envelope>"
            Dim Body As Byte() = System.Text.Encoding.UTF8.GetBytes(Fault)
            Context.Response.StatusCode = 500
            Context.Response.ContentType = "text/xml; charset=utf-8"
            Context.Response.ContentLength64 = Body.Length
            Context.Response.OutputStream.Write(Body, 0, Body.Length)
            Context.Response.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Listener.Close()
        End Sub
    End Class

End Namespace
