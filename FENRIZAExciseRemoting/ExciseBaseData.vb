Imports FENRIZA.SharedRemoting

''' <summary>
''' Base of the Excise item classes: the company item with the application's cGlobal on top, since
''' FENRIZABaseClassItem takes only the database.
''' </summary>
<Serializable>
Public Class ExciseBaseDataItem
    Inherits FENRIZABaseClassItem

    Public GlobalClass As cGlobal

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB)
        GlobalClass = pGlobal
    End Sub

    Public Sub LogMessage(ByVal psMessage As String, Optional ByVal pEx As System.Exception = Nothing, Optional ByVal pErrorType As System.Diagnostics.TraceEventType = TraceEventType.Error)
        If GlobalClass IsNot Nothing Then GlobalClass.LogMessage(psMessage, pEx, pErrorType)
    End Sub
End Class

''' <summary>
''' Base of the Excise collections: the company collection with the application's cGlobal, which
''' it hands on to every item it makes.
''' </summary>
<Serializable>
Public Class ExciseBaseDataCollection(Of T As FENRIZABaseClassItem)
    Inherits FENRIZABaseClassCollection(Of T)

    Public GlobalClass As cGlobal

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB)
        GlobalClass = pGlobal
    End Sub

    ''' <summary>
    ''' Items are made with New(pDB, pGlobal) where T has it; other items, such as cAudit, are made
    ''' by the base with the database only, and an Excise item among them still gets GlobalClass.
    ''' </summary>
    Protected Overrides Function CreateItem() As T
        Dim ctor As System.Reflection.ConstructorInfo = GetType(T).GetConstructor(New Type() {GetType(FENRIZADataBase).MakeByRefType(), GetType(cGlobal).MakeByRefType()})
        If ctor IsNot Nothing Then Return DirectCast(ctor.Invoke(New Object() {_DB, GlobalClass}), T)
        Dim item As T = MyBase.CreateItem()
        If TypeOf item Is ExciseBaseDataItem Then DirectCast(CObj(item), ExciseBaseDataItem).GlobalClass = GlobalClass
        Return item
    End Function
End Class
