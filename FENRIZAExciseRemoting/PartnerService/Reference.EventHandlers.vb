' Declares the seven completion-event delegate types of the PartnerService web service client,
' covering payments, convenience-fee calculation, citation payments and token generation. Each
' handler receives the sender and the matching completed-event arguments type, and the generated
' client uses those arguments to hand back the outcome of the corresponding asynchronous call.
' Option Strict Off applies to this file only.
Option Strict Off
Option Explicit On

Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace PartnerService
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub MakePaymentCompletedEventHandler(ByVal sender As Object, ByVal e As MakePaymentCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub CalcConvenienceFeeCompletedEventHandler(ByVal sender As Object, ByVal e As CalcConvenienceFeeCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub CalcConvenienceFeeByAmountCompletedEventHandler(ByVal sender As Object, ByVal e As CalcConvenienceFeeByAmountCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub PayCitationCompletedEventHandler(ByVal sender As Object, ByVal e As PayCitationCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub GenerateTokenCompletedEventHandler(ByVal sender As Object, ByVal e As GenerateTokenCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub PayCitationsSecureCompletedEventHandler(ByVal sender As Object, ByVal e As PayCitationsSecureCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0")>  _
    Public Delegate Sub PayCitationsCompletedEventHandler(ByVal sender As Object, ByVal e As PayCitationsCompletedEventArgs)
    
End Namespace
