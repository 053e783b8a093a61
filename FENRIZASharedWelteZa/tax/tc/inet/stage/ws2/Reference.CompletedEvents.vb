' Carries the outcome of asynchronous web-service calls back to the caller, one event-argument
' class and one handler delegate per operation, plus an enum used in the service's XML messages.
' The code that finishes a call builds an argument object from an object array of results, the
' error if any, a cancel flag and the caller's user state, then passes it to a handler of the
' matching delegate type. A handler reads Result, which rethrows any stored failure before
' returning the first element of the array cast to the operation's return type. Every argument
' class follows this same pattern and differs only in that return type.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace tax.tc.inet.stage.ws2

    ''' <summary>
    ''' Completion data for the IssueNumber call, whose result is a String.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class IssueNumberCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the array reference passed to the constructor, so later changes to that array show
        ''' through Result. Only element 0 is ever read.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Friend, so only code in this assembly can create it. The base class stores the
        ''' exception, the cancel flag and the user state that AsyncCompletedEventArgs exposes.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' Read this only after checking Error and Cancelled, or be ready for it to throw.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                ' RaiseExceptionIfNecessary throws TargetInvocationException wrapping Error when
                ' an error was stored. When Error is Nothing but the call was cancelled, it throws
                ' InvalidOperationException instead, so a failed or cancelled call never reaches
                ' the array.
                Me.RaiseExceptionIfNecessary
                ' A results array that is Nothing or empty makes this index throw. CType to String
                ' throws InvalidCastException if element 0 holds some other non-string type, and
                ' returns Nothing if element 0 is Nothing.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Completion data for AuthorizeAmount, returning a vsResult through the same check-then-cast
    ''' Result pattern as the class above.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class AuthorizeAmountCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As vsResult
            Get
                Me.RaiseExceptionIfNecessary
                ' CType to the class type vsResult is a reference conversion, so a Nothing element
                ' 0 yields Nothing and a foreign type throws InvalidCastException.
                Return CType(Me.results(0),vsResult)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Completion data for CaptureAmount, also returning a vsResult.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CaptureAmountCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As vsResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),vsResult)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Completion data for CaptureAmount1, a separate type from CaptureAmountCompletedEventArgs
    ''' even though both return vsResult, so each operation's handler stays distinct.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CaptureAmount1CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As vsResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),vsResult)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Completion data for SubmitCheck, returning an ecData.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SubmitCheckCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As ecData
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),ecData)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Completion data for CheckStatus, returning an ecData like SubmitCheck and
    ''' ValidateRoutingNumber.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CheckStatusCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As ecData
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),ecData)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Completion data for ValidateRoutingNumber, returning an ecData.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ValidateRoutingNumberCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As ecData
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),ecData)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Completion data for RouteMessages, returning an ecMessages.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RouteMessagesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As ecMessages
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),ecMessages)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Completion data for AllowLiveTransactions, the only class here whose Result is a value type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class AllowLiveTransactionsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' Unlike the reference-typed classes, a Nothing element 0 does not surface as
                ' Nothing: VB's CType turns it into False, so a missing answer cannot be told
                ' apart from a real False. A boxed non-Boolean can still throw
                ' InvalidCastException.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Handler shape for AllowLiveTransactions completion. The sender is whatever raises the event,
    ''' and e carries the typed outcome.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub AllowLiveTransactionsCompletedEventHandler(ByVal sender As Object, ByVal e As AllowLiveTransactionsCompletedEventArgs)

    ''' <summary>
    ''' Handler shape for AuthorizeAmount completion.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub AuthorizeAmountCompletedEventHandler(ByVal sender As Object, ByVal e As AuthorizeAmountCompletedEventArgs)

    ''' <summary>
    ''' Handler shape for CaptureAmount1 completion, kept apart from CaptureAmount's handler because
    ''' its argument type differs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub CaptureAmount1CompletedEventHandler(ByVal sender As Object, ByVal e As CaptureAmount1CompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub CaptureAmountCompletedEventHandler(ByVal sender As Object, ByVal e As CaptureAmountCompletedEventArgs)

    ''' <summary>
    ''' Serializable for binary formatters. XmlTypeAttribute ties the type to the service's XML
    ''' namespace so the XmlSerializer matches it against the service's schema.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://ws2.stage.payments.example:8030/ws/PaymentService.ws/")>  _
    Public Enum ChargeType As Integer

        ''' <summary>
        ''' As the zero value, this is what an unassigned ChargeType field holds, so a request built
        ''' without setting the charge type sends Immediate.
        ''' </summary>
        Immediate = 0

        ''' <summary>
        ''' The XmlSerializer writes enum members by name, so the text Authorize goes on the wire
        ''' rather than the number 1. Renaming a member changes the XML even when its value stays
        ''' the same.
        ''' </summary>
        Authorize = 1
    End Enum

    ''' <summary>
    ''' Handler shape for CheckStatus completion.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub CheckStatusCompletedEventHandler(ByVal sender As Object, ByVal e As CheckStatusCompletedEventArgs)

    ''' <summary>
    ''' Handler shape for IssueNumber completion.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub IssueNumberCompletedEventHandler(ByVal sender As Object, ByVal e As IssueNumberCompletedEventArgs)

    ''' <summary>
    ''' Handler shape for RouteMessages completion.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub RouteMessagesCompletedEventHandler(ByVal sender As Object, ByVal e As RouteMessagesCompletedEventArgs)

    ''' <summary>
    ''' Handler shape for SubmitCheck completion.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub SubmitCheckCompletedEventHandler(ByVal sender As Object, ByVal e As SubmitCheckCompletedEventArgs)

    ''' <summary>
    ''' Handler shape for ValidateRoutingNumber completion. Like every delegate here, it pairs with
    ''' the argument class of the same prefix and with no other.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub ValidateRoutingNumberCompletedEventHandler(ByVal sender As Object, ByVal e As ValidateRoutingNumberCompletedEventArgs)

End Namespace
