Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace de.lorbevik.www

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0")>  _
    Public Delegate Sub receiveNewAppointmentsCompletedEventHandler(ByVal sender As Object, ByVal e As receiveNewAppointmentsCompletedEventArgs)

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0")>  _
    Public Delegate Sub receiveNewEventsCompletedEventHandler(ByVal sender As Object, ByVal e As receiveNewEventsCompletedEventArgs)

End Namespace
