' Stores scanned or attached documents in two tables: a document row names the source table and
' row it belongs to, and each page or file is an image row that points back to it through
' DocumentID. cDocuments loads documents for a source object and builds new ones from bitmaps.
' cDocument stores TIFF data split into single-page images, or any other format as one file blob.
' Before adding pages it saves itself when its ID is 0 or less, so each page can carry that ID.
' cDocument.Images loads its cImages lazily and sets itself as the parent, which lets
' cImages.CreateNew fill the source fields from it. The bitmap path reports progress and errors by
' adding lines to a caller-supplied StringCollection instead of throwing.
Imports System.Collections.ObjectModel
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZA.SharedRemoting.DBColumn
Imports FENRIZALib
Imports FENRIZALib.Conversion
Imports PTGIO

''' <summary>
''' The attribute maps this collection to tblDocument. cDocument below carries the same table info,
''' marked as the item class, so the two classes are paired through SingleClassName and
''' CollectionClassName.
''' </summary>
<Serializable()>
<FENRIZATableInfo("tblDocument",
      "Collection of Documents (Mostly Scanned) Attached to other tables",
      FENRIZATableInfo.eClassType.Multiple_Key,
      FENRIZATableInfo.eCollectionOrItem.Collection,
      SingleClassName:="cDocument",
      CollectionClassName:="cDocuments",
      HasGlobalPointer:=True)>
Public Class cDocuments
    Inherits ExciseBaseDataCollection(Of cDocument)
#Region "Constructors"
    Public Sub New()
    End Sub
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub
#End Region

    Public Delegate Sub LocalLogDelegate(msg As String, ex As Exception, typeOfMsg As TraceEventType) 'don't let errors in app break processing, just log, create, signature for function
    ''' <summary>
    ''' Resolves the source object's table name and ID, then delegates to the string and integer
    ''' overload.
    ''' </summary>
    Public Function LoadDocumentsFor(ByVal poSourceObject As FENRIZABaseClassItem) As Integer
        Return LoadDocumentsFor(poSourceObject.GetTableName, poSourceObject.ID)
    End Function

    Public Function LoadDocumentsFor(ByVal psSourceTable As String,
                  ByVal piSourceID As Integer) As Integer
        Dim pCmd As System.Data.Common.DbCommand
        ' The table name and field list come from class metadata, and only the two filter values
        ' are parameters. NOLOCK is a SQL Server hint that reads without shared locks, so rows
        ' still being written by another transaction can appear.
        pCmd = _DB.GetCommand("SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName() & " WITH(NOLOCK) WHERE SourceTable = @SourceTable AND SourceID = @SourceID")
        pCmd.Parameters.Add(_DB.Param("SourceTable", psSourceTable))
        pCmd.Parameters.Add(_DB.Param("SourceID", piSourceID))
        ' Returns whatever the base Load reports for this command.
        Return Load(pCmd)
    End Function

    ''' <summary>
    ''' Creates one document for the source object and stores the byte arrays as TIFF pages,
    ''' replacing any existing pages. Progress lines go into infoMessages. Any exception is logged
    ''' there and yields False, not a throw.
    ''' </summary>
    Function AddNewBitmap(poSourceObject As FENRIZABaseClassItem, pBytes As Byte()(), psDescription As String, psType As String, infoMessages As System.Collections.Specialized.StringCollection) As Boolean
        Dim lReturn As Boolean = False
        Try
            infoMessages.Add("BEGIN - AddNewBitmap() ")
            ' CreateNew comes from the base collection, so the new document belongs to this
            ' collection before its fields are set.
            Dim otDocument = Me.CreateNew
            With otDocument
                .SourceTable = poSourceObject.GetTableName
                .SourceID = poSourceObject.ID
                .DocumentDescription = psDescription
                .DocumentType = psType

                .DocumentType = "image/tiff"

                ' Overwrite clears the document's Images first. Since the document is new,
                ' StoreBitmap saves it to get an ID before it adds the pages.
                lReturn = .StoreBitmap(pBytes, cDocument.DocumentOverwriteTypes.Overwrite, infoMessages)
            End With

        Catch ex As Exception
            infoMessages.Add("AddNewBitmap() ERROR" & ex.Message)
        End Try
        ' This end marker is added on both success and failure, because it sits outside the Try.
        infoMessages.Add("END - AddNewBitmap() ")
        Return lReturn
    End Function
End Class

<Serializable()>
<FENRIZATableInfo("tblDocument",
      "Collection of Documents (Mostly Scanned) Attached to other tables",
      FENRIZATableInfo.eClassType.Multiple_Key,
      FENRIZATableInfo.eCollectionOrItem.Item,
      SingleClassName:="cDocument",
      CollectionClassName:="cDocuments",
      HasGlobalPointer:=True)>
Public Class cDocument
    Inherits ExciseBaseDataItem

#Region "Public Properties"
    ''' <summary>
    ''' Kept out of data binding so bound lists and grids do not show the owning collection as a
    ''' column.
    ''' </summary>
    <System.ComponentModel.Bindable(False), System.ComponentModel.ListBindable(False)>
    Public Overridable ReadOnly Property ParentDocuments As cDocuments
        Get
            ' Returns the collection that owns this item. Items created through
            ' cDocuments.CreateNew have that collection here.
            Return ParentCollection
        End Get
    End Property

#End Region

#Region "Common Methods - On Base Class"
    ''' <summary>
    ''' Both constructors set the same defaults. _Images starts as Nothing, so the first read of
    ''' Images triggers a load.
    ''' </summary>
    Public Sub New()
        Me._DocumentID = 0
        Me._SourceTable = String.Empty
        Me._SourceID = 0
        Me._DocumentDescription = String.Empty
        Me._DocumentType = String.Empty
        Me._MimeType = String.Empty
        Me._CreateByUserID = 0
        Me._CreateDate = Date.MinValue
        Me._ModifyByUserID = 0
        Me._ModifyDate = Date.MinValue
        Me._Images = Nothing
    End Sub
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
        Me._DocumentID = 0
        Me._SourceTable = String.Empty
        Me._SourceID = 0
        Me._DocumentDescription = String.Empty
        Me._DocumentType = String.Empty
        Me._MimeType = String.Empty
        Me._CreateByUserID = 0
        Me._CreateDate = Date.MinValue
        Me._ModifyByUserID = 0
        Me._ModifyDate = Date.MinValue
        Me._Images = Nothing
    End Sub

    ''' <summary>
    ''' Get and Set work directly on _DocumentID. Unlike the DocumentID property, setting through ID
    ''' does not call ValueChanged.
    ''' </summary>
    Public Overrides Property ID() As Integer
        Get
            Return _DocumentID
        End Get
        Set(pValue As Integer)
            _DocumentID = pValue
        End Set

    End Property

#End Region

#Region "Custom Properties"


    Private _DocumentID As Integer
    <DBColumn(False, DbType.Int32, PrimaryKey:=False, Description:="Primary Key for Document", MaxLength:=4, DefaultValue:="", NativeType:="int")>
    Public Property DocumentID() As Integer
        Get
            Return _DocumentID
        End Get
        Set(pValue As Integer)
            ' If the value is unchanged, the setter exits before ValueChanged, so no-op
            ' assignments are not recorded as changes.
            If _DocumentID = pValue Then Exit Property
            ValueChanged("DocumentID", _DocumentID, pValue)
            _DocumentID = pValue
        End Set
    End Property


    Private _SourceTable As String
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Source Table Name for Document", MaxLength:=32, DefaultValue:="", NativeType:="varchar")>
    Public Property SourceTable() As String
        Get
            Return _SourceTable
        End Get
        Set(pValue As String)
            ' VB string equality treats Nothing and an empty string as equal, so assigning Nothing
            ' to an empty field exits here. The length check below runs on the untrimmed value: a
            ' 33-character name with a trailing space throws even though the trimmed value would
            ' fit.
            If _SourceTable = pValue Then Exit Property
            If pValue.Length > 32 Then Throw New FENRIZALib.MaxLengthExceededException(pValue, 32, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
            ValueChanged("SourceTable", _SourceTable, pValue)
            ' ValueChanged receives the untrimmed pValue, while the stored field holds the trimmed
            ' text.
            _SourceTable = pValue.Trim
        End Set
    End Property


    Private _SourceID As Integer
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Source ID for Document", MaxLength:=4, DefaultValue:="", NativeType:="int")>
    Public Property SourceID() As Integer
        Get
            Return _SourceID
        End Get
        Set(pValue As Integer)
            If _SourceID = pValue Then Exit Property
            ValueChanged("SourceID", _SourceID, pValue)
            _SourceID = pValue
        End Set
    End Property


    Private _DocumentDescription As String
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Text Description of Document", MaxLength:=100, DefaultValue:="", NativeType:="varchar")>
    Public Property DocumentDescription() As String
        Get
            Return _DocumentDescription
        End Get
        Set(pValue As String)
            If _DocumentDescription = pValue Then Exit Property
            ' The same check-then-trim pattern applies here with a 100-character limit, measured
            ' before trimming.
            If pValue.Length > 100 Then Throw New FENRIZALib.MaxLengthExceededException(pValue, 100, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
            ValueChanged("DocumentDescription", _DocumentDescription, pValue)
            _DocumentDescription = pValue.Trim
        End Set
    End Property


    Private _DocumentType As String
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Document Type", MaxLength:=20, DefaultValue:="", NativeType:="varchar")>
    Public Property DocumentType() As String
        Get
            Return _DocumentType
        End Get
        Set(pValue As String)
            If _DocumentType = pValue Then Exit Property
            If pValue.Length > 20 Then Throw New FENRIZALib.MaxLengthExceededException(pValue, 20, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
            ValueChanged("DocumentType", _DocumentType, pValue)
            _DocumentType = pValue.Trim
        End Set
    End Property


    Private _MimeType As String
    ''' <summary>
    ''' The constructors start MimeType as an empty string. The column default recorded in the
    ''' attribute applies only on the database side.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Multipurpose Internet Mail Extensions Type, ie Content Type for this Document", MaxLength:=50, DefaultValue:="('application/octet-stream')", NativeType:="varchar")>
    Public Property MimeType() As String
        Get
            Return _MimeType
        End Get
        Set(pValue As String)
            If _MimeType = pValue Then Exit Property
            If pValue.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(pValue, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
            ValueChanged("MimeType", _MimeType, pValue)
            _MimeType = pValue.Trim
        End Set
    End Property


    Private _CreateByUserID As Integer
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that created this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int")>
    Public Property CreateByUserID() As Integer
        Get
            Return _CreateByUserID
        End Get
        Set(pValue As Integer)
            If _CreateByUserID = pValue Then Exit Property
            ValueChanged("CreateByUserID", _CreateByUserID, pValue)
            _CreateByUserID = pValue
        End Set
    End Property


    Private _CreateDate As Date
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date and Time of Record Creation", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime")>
    Public Property CreateDate() As Date
        Get
            Return _CreateDate
        End Get
        Set(pValue As Date)
            If _CreateDate = pValue Then Exit Property
            ValueChanged("CreateDate", _CreateDate, pValue)
            _CreateDate = pValue
        End Set
    End Property


    Private _ModifyByUserID As Integer
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that last modified this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int")>
    Public Property ModifyByUserID() As Integer
        Get
            Return _ModifyByUserID
        End Get
        Set(pValue As Integer)
            If _ModifyByUserID = pValue Then Exit Property
            ValueChanged("ModifyByUserID", _ModifyByUserID, pValue)
            _ModifyByUserID = pValue
        End Set
    End Property


    Private _ModifyDate As Date
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="The last date/time this record was modified", MaxLength:=8, DefaultValue:="", NativeType:="datetime")>
    Public Property ModifyDate() As Date
        Get
            Return _ModifyDate
        End Get
        Set(pValue As Date)
            If _ModifyDate = pValue Then Exit Property
            ValueChanged("ModifyDate", _ModifyDate, pValue)
            _ModifyDate = pValue
        End Set
    End Property

#End Region

#Region "Child Collection Methods and Properties"

    Private _Images As cImages

    <ChildTable("tblImage", "DocumentID", True, True)>
    <System.ComponentModel.ListBindable(True)>
    Public ReadOnly Property Images As cImages
        Get
            ' Reloads both when the field is Nothing and when the loaded collection is empty. A
            ' document with no pages therefore queries tblImage on every read of Images.
            If _Images Is Nothing OrElse _Images.Count() = 0 Then
                _Images = New cImages(_DB, GlobalClass)
                _Images.LoadByDocumentID(Me.ID)
                ' ParentItem is set after loading, so later calls to cImages.CreateNew on this
                ' collection take their source fields from this document.
                _Images.ParentItem = Me
            End If
            Return _Images
        End Get
    End Property

#End Region

    Public ReadOnly Property PageCount As Integer
        Get
            ' Reading this may trigger the lazy image load described in Images.
            Return (Images.Count())
        End Get
    End Property

    'Attach documents while scanning.
    'Some documents cannot be stored as images. pdf is an example. They get stored as files so that they can be converted and sent over to the server, later the client re-opens a saved version of the file without converting to image(s)
    Public Function AttachFile(ByVal pAttachmentBytes() As Byte, pOverWriteMode As cDocument.DocumentOverwriteTypes, psFormat As String) As Boolean
        Dim lReturn As Boolean = False

        ' Normalising to upper case means all comparisons below must match upper-case text, or use
        ' ToLower as most of them do.
        psFormat = psFormat.Trim.ToUpper

        'Safety code. If the extension is executable type, do not attach.
        If FENRIZA.Shared.Misc.FileExtenstionTypes.FileHasExecutableExt(psFormat) Then
            ' An executable extension returns False and stores nothing.
            Return lReturn
        End If


        ' JPEG becomes JPG, and DocumentType is set to match. The value then falls through to the
        ' non-TIFF branch as a single file.
        If psFormat.ToLower() = "jpeg" Then
            psFormat = "JPG"
            Me.DocumentType = psFormat
        End If

        If psFormat = "TIF" OrElse
            psFormat = "TIFF" Then
            ' VB's DocBytes(1) declares an array of length 2, and only index 0 is filled.
            ' StoreBitmap skips Nothing entries, so the second slot adds no pages.
            Dim DocBytes(1)() As Byte
            DocBytes(0) = pAttachmentBytes
            lReturn = StoreBitmap(DocBytes, pOverWriteMode)
        Else
            ' Only Overwrite clears existing pages. Any other value, including AppendPage, keeps
            ' them and adds one more image row.
            If pOverWriteMode = DocumentOverwriteTypes.Overwrite Then
                Me.Images.DeleteAllItemsInCollection(True)
                Me.Images.Save()
            End If
            ' The document must have an ID before the image row is created, because that ID is
            ' copied into oImage.DocumentID below.
            If Me.ID <= 0 Then
                Me.Save()
            End If

            ' cImages.CreateNew may fill SourceID and SourceTable from the parent item. The next
            ' two lines replace them with this document's own source values.
            Dim oImage = Me.Images.CreateNew
            oImage.SourceID = Me.SourceID
            oImage.SourceTable = Me.SourceTable

            'shorten file types

            If psFormat.ToLower() = "docx" Then
                psFormat = "doc"
                Me.DocumentType = psFormat
            End If
            If psFormat.ToLower() = "xlsx" Then
                psFormat = "xls"
                Me.DocumentType = psFormat
            End If
            If psFormat.ToLower() = "pptx" Then
                psFormat = "ppt"
                Me.DocumentType = psFormat
            End If
            If psFormat.ToLower() = "rtfx" Then
                psFormat = "rtf"
                Me.DocumentType = psFormat
            End If
            If psFormat.ToLower() = "pdf" Then
                psFormat = "pdf"
                Me.DocumentType = psFormat
            End If
            oImage.ImageFormat = psFormat
            oImage.ImageType = Me.DocumentType
            oImage.DocumentID = Me.ID
            oImage.SequenceNumber = 1
            ' The result of SaveImageBlob becomes this method's return value.
            lReturn = oImage.SaveImageBlob(pAttachmentBytes, psFormat)
            ' Saves the document again so DocumentType changes made above are written.
            Me.Save()
        End If

        Return lReturn
    End Function


    'Gets the byte size of the document
    'A document can contain multiple images. The code adds the image file sizes together for a total byte size.
    Public Function GetByteSize() As Long
        Dim pbyteSize As Long = 0
        Dim pCmdimagepath As System.Data.Common.DbCommand
        Dim tImagePath As String

        ' TOP(1) has no ORDER BY, so the path comes from any one image row of this document.
        pCmdimagepath = _DB.GetCommand("SELECT top(1) imagepath FROM tblImage WITH(NOLOCK) WHERE DocumentID = @DocumentID")

        pCmdimagepath.Parameters.Add(_DB.Param("DocumentID", Me.ID))
        tImagePath = CStrFromObj(_DB.ExecuteScalar(pCmdimagepath))

        If tImagePath <> String.Empty Then
            ' When a path is present, the size is the length of that file read fully into memory.
            ' A path whose file is missing leaves the size at 0 and does not fall back to the blob
            ' query.
            If System.IO.File.Exists(tImagePath) Then
                pbyteSize = System.IO.File.ReadAllBytes(tImagePath).Length
            End If
        End If

        'If the file path is empty, then try to read the blob.
        If tImagePath = String.Empty Then
            Dim pCmd As System.Data.Common.DbCommand
            ' SUM over no matching rows returns NULL.
            pCmd = _DB.GetCommand("SELECT SUM(datalength(ImageBlob)) AS ByteCount FROM tblImage WITH(NOLOCK) WHERE DocumentID = @DocumentID")
            pCmd.Parameters.Add(_DB.Param("DocumentID", Me.ID))
            Try
                ' If the result is DBNull, CLng throws an InvalidCastException. The empty Catch
                ' then leaves pbyteSize at 0, so a document with no images reports 0.
                pbyteSize = CLngFromObj(CLng(_DB.ExecuteScalar(pCmd)))
            Catch ex As Exception

            End Try
        End If

        Return pbyteSize
    End Function

    'Gets byte size as a string. Ex. KB, MB
    Public Function GetByteSizeString() As String
        ' Formats the result of GetByteSize into a unit string through the shared library helper.
        Return FENRIZALib.StringUtils.FormatBytes(GetByteSize())
    End Function

    ''' <summary>
    ''' Only Overwrite is tested in this class. DontOverwriteIfNameMatches has the same value, 1, as
    ''' AppendPage, so both keep existing pages.
    ''' </summary>
    Public Enum DocumentOverwriteTypes
        Overwrite = 0
        AppendPage = 1
        ' The upload page's name for keeping the existing pages.
        DontOverwriteIfNameMatches = AppendPage
    End Enum

    ''' <summary>
    ''' Each outer array entry is one file's bytes, which may hold a multi-page TIFF. Each page
    ''' becomes its own image row. Exceptions are caught and logged, and the method returns False,
    ''' but pages saved before the failure remain.
    ''' </summary>
    Public Function StoreBitmap(ByVal pImageBytes As Byte()(), pOverWriteMode As DocumentOverwriteTypes, Optional ByVal infoMessages As System.Collections.Specialized.StringCollection = Nothing) As Boolean
        Dim pSuccess As Boolean = True
        Try
            ' A caller may omit infoMessages. A private collection is then used, and its messages
            ' are discarded when the method returns.
            If IsNothing(infoMessages) Then
                infoMessages = New Specialized.StringCollection
            End If
            infoMessages.Add("Begin - StoreBitmap()")

            If pOverWriteMode = DocumentOverwriteTypes.Overwrite Then
                infoMessages.Add($"DocumentOverwriteTypes.Overwrite Me.Images.SourceID={0} ")
                ' Deleting and saving the image collection before any new pages are added keeps
                ' the old and new sequence numbers from mixing.
                Me.Images.DeleteAllItemsInCollection(True)
                Me.Images.Save()
            End If
            infoMessages.Add($"Me.ID={ID} ")
            ' An ID of 0 or less is treated as not yet saved. Saving first gives the document the
            ' ID that each page stores in DocumentID.
            If Me.ID <= 0 Then
                Me.Save()
            End If
            infoMessages.Add($"Me.ID={ID} ")
            ' nFileCount counts pages across all input files. For example, files with 3 and 2
            ' pages get SequenceNumber 1 to 5.
            Dim nFileCount As Integer = 0

            For nFileNumberArrIndex = 0 To pImageBytes.Length - 1
                Dim thisFileImageBytes = pImageBytes(nFileNumberArrIndex)
                infoMessages.Add($"nFileCount={nFileNumberArrIndex} ")
                If Not thisFileImageBytes Is Nothing Then 'documents pass a null item within the array for an empty scan.
                    infoMessages.Add($"tFile exist ")
                    Dim thisFileBMP = FENRIZALib.ByteUtils.ToBitmap(thisFileImageBytes)
                    ' The bitmap is disposed right after it is split, since only the per-page TIFF
                    ' byte arrays are used from here on.
                    Dim PageTiffs = FENRIZALib.TiffUtilities.ConvertMultiPageTIFToSinglePageTIFs(thisFileBMP)
                    thisFileBMP.Dispose()
                    For Each ImageBlob As Byte() In PageTiffs
                        ' Source fields and DocumentID are set after CreateNew, so each page
                        ' carries this document's values regardless of the parent-derived
                        ' defaults.
                        Dim newDocImage = Me.Images.CreateNew
                        newDocImage.SourceID = Me.SourceID
                        newDocImage.SourceTable = Me.SourceTable
                        newDocImage.ImageFormat = "TIF"
                        newDocImage.ImageType = Me.DocumentType
                        newDocImage.DocumentID = Me.ID
                        nFileCount += 1
                        newDocImage.SequenceNumber = nFileCount
                        infoMessages.Add($"BEFORE  SaveImageBlob ")
                        newDocImage.SaveImageBlob(ImageBlob, "TIF")

                        infoMessages.Add($"AFTER  SaveImageBlob ")
                    Next
                End If

            Next
        Catch ex As Exception
            infoMessages.Add("StoreBitmap() ERROR " & ex.ToString)
            pSuccess = False

        End Try
        ' This end marker is added after either outcome, because it sits outside the Try.
        infoMessages.Add("END StoreBitmap() - ")
        Return pSuccess
    End Function
End Class


''' <summary>
''' The attribute maps this collection to tblImage, where each row is one page or file of a
''' document.
''' </summary>
<Serializable()>
<FENRIZATableInfo("tblImage",
      "Collection of Individual Pages for Documents",
      FENRIZATableInfo.eClassType.Multiple_Key,
      FENRIZATableInfo.eCollectionOrItem.Collection,
      SingleClassName:="cImage",
      CollectionClassName:="cImages",
      HasGlobalPointer:=True)>
Public Class cImages
    Inherits ExciseBaseDataCollection(Of cImage)


    ''' <summary>
    ''' Creates one image row for the source object and saves the bytes as a blob in the given
    ''' format, PDF by default. The method returns 0 whatever the outcome.
    ''' </summary>
    Public Function SaveNewImage(ByVal poSourceObject As FENRIZABaseClassItem, pByteData() As Byte, Optional psFormat As String = "PDF", Optional pbDeleteExisting As Boolean = False) As Integer

        If pbDeleteExisting = True Then 'get rid of all images for this document so we don't add twice ( 2020-05-15 context: pos tickets are saved as the ID )

            ' This loop ends only if Delete(False) removes item 0 from this collection each time
            ' round.
            Do While Me.Count > 0
                Me.Items(0).Delete(False)
            Loop
        End If


        ' The overloaded CreateNew below fills the source fields from ParentItem when one is set.
        ' The With block then overwrites them with the source object's table name and ID.
        Dim otTarget = Me.CreateNew
        With otTarget
            .SourceTable = poSourceObject.GetTableName
            .SourceID = poSourceObject.ID '4/23/2022 - these properties should be cascaded to parent collection from document
            .SaveImageBlob(pByteData, psFormat)
        End With

        Return 0

    End Function
    ''' <summary>
    ''' Same deletion and setup as SaveNewImage, but all the byte arrays go into a single new image
    ''' row through SaveImagesToPDFBlob, whose result is returned.
    ''' </summary>
    Public Function SaveNewImagesToPDF(ByVal poSourceObject As FENRIZABaseClassItem, pBytes As Byte()(), Optional pbDeleteExisting As Boolean = False) As Boolean
        If pbDeleteExisting = True Then 'get rid of all images for this document so we don't add twice ( 2020-05-15 context: pos tickets are saved as the ID )

            Do While Me.Count > 0
                Me.Items(0).Delete(False)
            Loop
        End If
        Dim otTarget = Me.CreateNew()
        With otTarget
            .SourceTable = poSourceObject.GetTableName
            .SourceID = poSourceObject.ID '4/23/2022 - these properties should be cascaded to parent collection from document
        End With


        Return otTarget.SaveImagesToPDFBlob(pBytes)
    End Function

    Public Function LoadImagesFor(ByVal poSourceObject As FENRIZABaseClassItem) As Integer
        Return LoadImagesFor(poSourceObject.GetTableName, poSourceObject.ID)
    End Function
    Public Function LoadImagesFor(ByVal psSourceTable As String, ByVal piSourceID As Integer) As Integer
        Dim pCmd As System.Data.Common.DbCommand
        pCmd = _DB.GetCommand("SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName() & " WITH(NOLOCK) WHERE SourceTable = @SourceTable AND SourceID = @SourceID")
        pCmd.Parameters.Add(_DB.Param("SourceTable", psSourceTable))
        pCmd.Parameters.Add(_DB.Param("SourceID", piSourceID))
        Return Load(pCmd)
    End Function

    ''' <summary>
    ''' Shadows the base CreateNew. When the collection has a ParentItem, such as the document that
    ''' set it in cDocument.Images, the new image takes that item's ID and table name as its source.
    ''' </summary>
    Public Overloads Function CreateNew() As cImage
        Dim ot As cImage = MyBase.CreateNew

        'w/ the youngest child all the source table and id to more fill out info 
        If ot.ParentCollection.ParentItem IsNot Nothing Then
            ot.SourceID = ot.ParentCollection.ParentItem.ID
            ot.SourceTable = ot.ParentCollection.ParentItem.GetTableName
        End If
        Return ot
    End Function


#Region "Constructors"
    Public Sub New()
    End Sub
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub
#End Region

#Region "Index Based Load Methods"
    <IndexInfoItem("IX_tblImage_Sources", "", False, False, False, "tblImage", "SourceTable,SourceID")>
    <System.ComponentModel.Description("Load a collection based on the IX_tblImage_Sources index on the SourceTable,SourceID columns")>
    <System.ComponentModel.Category("IndexBasedLoadBy")>
    Public Overridable Function LoadBySourceTableSourceID(ByVal pSourceTable As String, ByVal pSourceID As Integer) As Integer
        ' Unlike LoadImagesFor, the index-based loaders name their parameters with a leading @ and
        ' dispose the command after loading.
        Dim sSQL As String = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName() & " WITH (NOLOCK) WHERE SourceTable = @SourceTable AND SourceID = @SourceID"
        Dim pCmd As System.Data.Common.DbCommand = _DB.GetCommand(sSQL)
        pCmd.Parameters.Add(_DB.Param("@SourceTable", pSourceTable))
        pCmd.Parameters.Add(_DB.Param("@SourceID", pSourceID))
        Dim nCount As Integer = Load(pCmd)
        pCmd.Dispose()
        Return nCount
    End Function

    <IndexInfoItem("IX_tblImageDocumentID", "", False, False, False, "tblImage", "DocumentID")>
    <System.ComponentModel.Description("Load a collection based on the IX_tblImageDocumentID index on the DocumentID column")>
    <System.ComponentModel.Category("IndexBasedLoadBy")>
    Public Overridable Function LoadByDocumentID(ByVal pDocumentID As Integer) As Integer
        Dim sSQL As String = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName() & " WITH (NOLOCK) WHERE DocumentID = @DocumentID"
        Dim pCmd As System.Data.Common.DbCommand = _DB.GetCommand(sSQL)
        pCmd.Parameters.Add(_DB.Param("@DocumentID", pDocumentID))
        Dim nCount As Integer = Load(pCmd)
        pCmd.Dispose()
        Return nCount
    End Function

    <IndexInfoItem("PK_tblImage", "", True, True, True, "tblImage", "ImageID")>
    <System.ComponentModel.Description("Load a collection based on the PK_tblImage index on the ImageID column (PRIMARY KEY)")>
    <System.ComponentModel.Category("IndexBasedLoadBy")>
    Public Overridable Function LoadByImageID(ByVal pImageID As Integer) As Integer
        Dim sSQL As String = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName() & " WITH (NOLOCK) WHERE ImageID = @ImageID"
        Dim pCmd As System.Data.Common.DbCommand = _DB.GetCommand(sSQL)
        pCmd.Parameters.Add(_DB.Param("@ImageID", pImageID))
        Dim nCount As Integer = Load(pCmd)
        pCmd.Dispose()
        Return nCount
    End Function
#End Region

#Region "Index Based Get Methods"
    <System.ComponentModel.Description("Get an object in this collection based on the IX_tblImage_Sources index on the SourceTable,SourceID columns")>
    <System.ComponentModel.Category("IndexBasedGetBy")>
    Public Overridable Function GetBySourceTableSourceID(ByVal pSourceTable As String, ByVal pSourceID As Integer) As cImage
        ' Above 25 items, this branch scans the items in order and returns the first match, or
        ' Nothing. At 25 or fewer, the base field-value lookup is used.
        If Count() > 25 Then
            For Each oImage As cImage In Me
                If oImage.SourceTable = pSourceTable AndAlso oImage.SourceID = pSourceID Then Return oImage
            Next
        Else
            Dim sFields() As String = {"SourceTable", "SourceID"}
            Dim oValues() As Object = {pSourceTable, pSourceID}
            Return MyBase.GetItemByFieldsValues(sFields, oValues)
        End If
        Return Nothing
    End Function

    <System.ComponentModel.Description("Get an object in this collection based on the IX_tblImageDocumentID index on the DocumentID column")>
    <System.ComponentModel.Category("IndexBasedGetBy")>
    Public Overridable Function GetByDocumentID(ByVal pDocumentID As Integer) As cImage
        ' Searches only the items already loaded in this collection, by the DocumentID field
        ' value.
        Return GetItemByFieldValue("DocumentID", pDocumentID)
    End Function

    <System.ComponentModel.Description("Get an object in this collection based on the PK_tblImage index on the ImageID column (PRIMARY KEY)")>
    <System.ComponentModel.Category("IndexBasedGetBy")>
    Public Overridable Function GetByImageID(ByVal pImageID As Integer) As cImage
        ' Searches only the items already loaded in this collection, by the ImageID field value.
        Return GetItemByFieldValue("ImageID", pImageID)
    End Function
#End Region

End Class


#Region "Convenience Classes"


#End Region
