Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes

''' <summary>
''' Collection of custom preference definitions. All behaviour comes from ExciseBaseDataCollection;
''' this class only binds it to cCustomPreference and its table.
''' </summary>
<FENRIZATableInfo("tblCustomPreference", "Custom Preference Item Definitions, Linked from tblPreference", FENRIZATableInfo.eClassType.Standard, FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cCustomPreference", CollectionClassName:="cCustomPreferences", HasGlobalPointer:=True, IsSettingsClass:=False)> _
<Serializable()> _
Public Class cCustomPreferences
    Inherits ExciseBaseDataCollection(Of cCustomPreference)

    'tCustomPreference
    '************************* Beginning of Generated Code tCustomPreference *******************************

    ''' ***************** GENERATED CODE *****************
    ''' 	[GEN] Sat, Mar 21 2009  [LAstUpdate Tue, Feb 20 2018 9:53 AM]
    ''' Table tCustomPreference 
    ''' 	U1 (1. Primary )
    ''' 	U3: UniqueIndex
    ''' 	GM (Sat, Mar 21 2009) 
    ''' 	V (1: ID)  int 
    ''' 	V  1: Name Generic Name for this Item (Must be Unique)  varchar(50) 
    ''' 	V (!: Description) Generic Description of this item  varchar(128) 
    ''' 	V (0: LocalizedText) Used for Dropdown boxes, this would be the user view of the items, while value is saved in the CustomPreferenceItem table.  varchar(50) 
    ''' 	V (1: Active) Turns on or off this item  bit(['((1))']) 
    ''' 	V (0: DataType) Text, Date, BigNumber, SmallNumber, SmallText  varchar(12[('Text')]) 
    ''' 	V (0: LastModifyDateTime)  datetime(['(getDate())']) 
    ''' endtable
    ''' ***************************************************


    ''' <summary>
    '''  Table tCustomPreference contains FENRIZA tablifier tags
    ''' 	---- V (1: ID)  int  
    ''' 	---- V  1: Name Generic Name for this Item (Must be Unique)  varchar(50) 
    ''' 	---- V (!: Description) Generic Description of this item  varchar(128) 
    ''' 	---- V (0: LocalizedText) Used for Dropdown boxes, this would be the user view of the items, while value is saved in the CustomPreferenceItem table.  varchar(50) 
    ''' 	---- V (1: Active) Turns on or off this item  bit(['((1))']) 
    ''' 	---- V (0: DataType) Text, Date, BigNumber, SmallNumber, SmallText  varchar(12[('Text')]) 
    ''' 	---- V (0: LastModifyDateTime)  datetime(['(getDate())']) 
    ''' </summary>

#Region " Public Types, Delegates and Events "

    '' #########################################################
    '' ## DELEGATES
    '' #########################################################

#End Region
#Region " Private Variables "


#End Region
#Region " Constructors "

    ''' <summary>
    ''' Builds the collection without a database or global object being passed.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Binds the collection to pDB and pGlobal, both passed by reference.
    ''' </summary>
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub


#End Region
#Region " Properties "


#End Region
#Region " Public Methods "


#End Region
#Region " Private Methods "

#End Region

End Class

'************************* End of Generated Code tCustomPreference *******************************
