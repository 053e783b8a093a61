' Represents one page of a document stored in tblImage and moves its bytes between the caller, the
' database and the file system. Page data comes from the file named by ImagePath, or from the
' ImageBlob column when that path is blank. GetImageMemoryStream and GetThumbnailBytes both read
' through GetImageBytes. A thumbnail is built on first request, from a rasterized first page for
' PDFs or a scaled bitmap otherwise, then saved as PNG into ThumbnailBlob and served from there
' afterwards. SaveImageBlob and ClearThumbnail both set ThumbnailBlob to NULL, so the next
' thumbnail request rebuilds it from the current data.
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Drawing
Imports System.Reflection
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZALib.ByteUtils
Imports FENRIZALib.Conversion
Imports FENRIZALib.Strings
Imports TorneTro
Imports FENRIZASharedRemoting

''' <summary>
''' A Collection of Individual Pages for Documents  Table tblImage, Primary Key ImageID
''' </summary>
<Serializable, FENRIZATableInfo("tblImage",
                            "Collection of Individual Pages for Documents",
                            FENRIZATableInfo.eClassType.DataObject,
                            FENRIZATableInfo.eCollectionOrItem.Item,
                            SingleClassName:="cImage",
                            CollectionClassName:="cImages",
                            HasGlobalPointer:=True)>
Public Class cImage
    Inherits ExciseBaseDataItem

#Region " Private Methods "

    ''' <summary>
    ''' Return this Images as a MemoryStream
    ''' </summary>
    ''' <returns>ImageMemoryStream</returns>
    Public Function GetImageMemoryStream() As IO.MemoryStream
        ' Wraps whatever GetImageBytes returns, so the stream holds either the file contents or
        ' the blob, depending on ImagePath.
        Return ToMemoryStream(GetImageBytes())
    End Function

    ''' <summary>
    ''' Retrieve Bytes for the Image (or PDF File)
    ''' </summary>
    ''' <returns>Byte array of the Images Data</returns>
    Public Function GetImageBytes() As Byte()
        ' Nothing is the result when a path is set but no file exists at it.
        GetImageBytes = Nothing
        ' Trimming first lets a whitespace-only path count as empty, so it reads the blob instead
        ' of looking for a file.
        ImagePath = ImagePath.Trim()
        If ImagePath = String.Empty Then
            'Load it from the Blob
            GetImageBytes = CType(_DB.ExecuteScalar("SELECT ImageBlob FROM " & GetTableName & " WITH(NOLOCK) WHERE " & IDFieldName & " = " & CStr(ID)), Byte())
        Else
            'Load it from the file
            If IO.File.Exists(ImagePath) Then
                GetImageBytes = IO.File.ReadAllBytes(ImagePath)
            End If
        End If
    End Function

    ''' <summary>
    ''' Return Byte Array containing a thumbnail for the ID
    ''' </summary>
    ''' <returns>Image as StreamData</returns>
    ''' <remarks>Creates the thumbnail if it doesn't already exist</remarks>
    Public Function GetThumbnailBytes() As Byte()
        ' The result stays Nothing on every early exit, so callers get Nothing when the row is
        ' missing, when the image bytes are missing, or when a PDF cannot be rendered.
        GetThumbnailBytes = Nothing
        Dim bData As Byte() = Nothing
        Dim o As Object
        ' The scalar is handled as three cases below: Nothing when no row matches the ID, DBNull
        ' when the row exists without a thumbnail, and otherwise the stored bytes.
        o = _DB.ExecuteScalar("SELECT ThumbnailBlob FROM " & GetTableName & " WITH(NOLOCK) WHERE " & IDFieldName & " = " & CStr(ID))
        ' No row for this ID: nothing is generated and the method falls through to return Nothing.
        If o Is Nothing Then
        ElseIf IsDBNull(o) Then
            'Get the Image and create the thumbnail
            Dim iThumb As Image = Nothing
            ' The third argument True makes the compare ignore case, so "pdf" and "PDF" both go to
            ' the rasterizer; any other format goes to the Bitmap branch.
            If String.Compare(ImageFormat, "PDF", True) = 0 Then
                'PDF handler
                Try
                    ' The outer Try turns failures while creating or releasing the rasterizer into
                    ' an ApplicationException carrying the image ID. The inner Try only logs
                    ' render failures as a warning and returns Nothing.
                    Dim pdfRast As New PTGPDFRasterize
                    Dim memstream As IO.MemoryStream = Nothing
                    Try
                        memstream = GetImageMemoryStream()
                        pdfRast.LoadPDF(memstream)
                        pdfRast.AntiAlias = True
                        pdfRast.Use1BitMode = False
                        pdfRast.DPI = 72
                        ' Only page 1 is requested, and 150 and 200 are the same figures the
                        ' bitmap branch passes to GetThumbnailImage.
                        iThumb = pdfRast.RenderPage(1, 150, 200)
                    Catch ex As Exception
                        ' A bad PDF is not fatal here: the failure is logged with the ID and the
                        ' method ends with Nothing. ThumbnailBlob stays NULL, so a later call
                        ' tries the render again.
                        My.Application.Log.WriteEntry("Could not Render Image# " & CStr(ID) & " possible corrupted PDF (Check %%EOF) " & ex.ToString, TraceEventType.Warning)
                        Try
                            memstream.Close()
                            memstream.Dispose()
                            pdfRast.Dispose()
                        Catch
                        End Try
                        Exit Function
                    End Try
                    ' Reached only when rendering succeeded; the Catch above does its own cleanup
                    ' before exiting.
                    memstream.Close()
                    memstream.Dispose()
                    pdfRast.Dispose()
                Catch ex As Exception
                    Throw New ApplicationException("Could init PDF rasterizer for Image ID " & CStr(Me.ID) & " " & ex.Message, ex)
                End Try
            Else
                'OTHER Handler
                Dim imgBytes As Byte() = GetImageBytes()
                ' A missing file or blob ends the call with Nothing rather than reaching the
                ' Bitmap constructor.
                If imgBytes Is Nothing Then Exit Function
                Dim thumbnail As New Bitmap(ToMemoryStream(imgBytes))
                ' GetThumbnailImage returns a separate 150 by 200 image, so the full-size bitmap
                ' can be disposed straight after. The callback and data arguments are not used and
                ' are passed as Nothing and IntPtr.Zero.
                iThumb = thumbnail.GetThumbnailImage(150, 200, Nothing, IntPtr.Zero)
                thumbnail.Dispose()
            End If

            ' iThumb is Nothing only if RenderPage returned nothing; then nothing is stored and
            ' Nothing is returned.
            If iThumb IsNot Nothing Then
                'Store the Image
                '  1.  Convert to PNG format
                Dim ms As New IO.MemoryStream()
                ' GetEncoderInfo returns Nothing when no installed encoder reports image/png.
                Dim myImageCodecInfo As Imaging.ImageCodecInfo = GetEncoderInfo("image/png")
                ' Create an EncoderParameters object. 
                ' An EncoderParameters object has an array of EncoderParameter 
                ' objects. In this case, there is only one 
                ' EncoderParameter object in the array. 
                Dim myEncoderParameters As New Imaging.EncoderParameters(1)
                ' Asks the PNG encoder for a colour depth of 8 bits through the single entry in
                ' the parameter array.
                Dim myEncoderParameter As New Imaging.EncoderParameter(Imaging.Encoder.ColorDepth, 8)
                myEncoderParameters.Param(0) = myEncoderParameter
                iThumb.Save(ms, myImageCodecInfo, myEncoderParameters)
                ' Rewinds the stream, because Save leaves the position at the end of the written
                ' data.
                ms.Seek(0, IO.SeekOrigin.Begin)
                bData = FromMemoryStream(ms)
                ms.Dispose()

                ' Save the thumbnail
                Dim cmd As DbCommand
                Dim param As DbParameter
                ' Writing the PNG back means later calls take the final Else branch and skip
                ' rendering entirely.
                cmd = _DB.GetCommand("UPDATE " & GetTableName & " SET ThumbnailBlob = @thumbnail WHERE " & IDFieldName & " = " & CStr(ID))
                param = _DB.Param("thumbnail", bData, DbType.Binary)
                param.Size = bData.Length
                param.Value = bData
                cmd.Parameters.Add(param)
                _DB.ExecuteNonQuery(cmd)
                iThumb.Dispose()
            End If
        Else
            'We just retrieved an existing thumbnail
            bData = CType(o, Byte())
        End If
        ' bData holds the fresh PNG or the stored thumbnail; it is Nothing when no row matched or
        ' no thumbnail image was produced.
        Return bData
    End Function

    ''' <summary>
    ''' Returns a GDI+ image encoder/decoder. 
    ''' </summary>
    ''' <param name="mimeType">String used to identify the desired encoder. We want image/png</param>
    Private Shared Function GetEncoderInfo(ByVal mimeType As String) As Imaging.ImageCodecInfo
        ' Walks the GDI+ encoders in order and returns the first whose MimeType equals the
        ' argument; returns Nothing when none match.
        Dim encoders As Imaging.ImageCodecInfo()
        encoders = Imaging.ImageCodecInfo.GetImageEncoders()
        For I As Integer = 0 To encoders.Length - 1
            If encoders(I).MimeType = mimeType Then Return encoders(I)
        Next I
        Return Nothing
    End Function

    ''' <summary>
    ''' Removes any existing thumbnail for this image from the database
    ''' </summary>
    ''' <remarks>Next time a thumbnail is requested it will be generated</remarks>
    Public Sub ClearThumbnail()
        Dim cmd As DbCommand
        ' Setting ThumbnailBlob to NULL puts GetThumbnailBytes back on its DBNull branch, so the
        ' next request renders and stores a new thumbnail. Only the row changes; no property of
        ' this object is touched.
        cmd = _DB.GetCommand("UPDATE " & GetTableName & " SET ThumbnailBlob = NULL WHERE " & IDFieldName & " = " & CStr(ID))
        _DB.ExecuteNonQuery(cmd)
    End Sub

    ''' <summary>
    ''' Stores the passed byte Image Data into ImageBlob
    ''' </summary>
    ''' <param name="pByteData">array of bytes to save</param>
    ''' <param name="psFormat">File format string</param>
    ''' <returns>True if Successful, False otherwise</returns>
    ''' <remarks>Any existing thumbnail is also dropped</remarks>
    Public Function SaveImageBlob(pByteData() As Byte, Optional psFormat As String = "PDF") As Boolean
        ' An empty path makes GetImageBytes read ImageBlob, so the blob written below becomes this
        ' page's data source.
        ImagePath = ""  'Clear out the ImagePath and put it in the blob
        ' The format is cut to three characters because the ImageFormat setter throws above three;
        ' for example "JPEG" is stored as "JPE" and "TIFF" as "TIF".
        If psFormat.Length > 3 Then psFormat = Left(psFormat, 3)
        ImageFormat = psFormat
        ' Saving pending changes first writes the cleared path and the new format to the row. The
        ' blob update below touches only ImageBlob and ThumbnailBlob.
        If Me.IsDirty Then
            Me.Save()
        End If
        Try
            'Store the bytes in the Blob
            Dim cmd As DbCommand
            Dim param As DbParameter
            ' Clearing ThumbnailBlob in the same statement stops an old thumbnail from outliving
            ' the image it was made from.
            cmd = _DB.GetCommand("UPDATE " & GetTableName & " SET ImageBlob = @image, ThumbnailBlob = NULL WHERE " & IDFieldName & " = " & CStr(ID))
            param = _DB.Param("image", pByteData, DbType.Binary)
            param.Size = pByteData.Length
            param.Value = pByteData
            cmd.Parameters.Add(param)
            ' The result is ExecuteNonQuery's affected-row count passed through CBoolFromObj.
            Return CBoolFromObj(_DB.ExecuteNonQuery(cmd))
        Catch ex As Exception
            ' Database errors are rethrown as ApplicationException with the original as the inner
            ' exception, so callers see errors as exceptions, not as a False result.
            Throw New ApplicationException("Could not store Image to database: " & ex.Message, ex)
        End Try
    End Function

    Public Function SaveImagesToPDFBlob(pBytes()() As Byte) As Boolean

    End Function
#End Region

#Region " Class Level Variable Declarations "
    ''' <summary>
    ''' Backing fields for the DBColumn properties below; _ImageID is shared by both ID and ImageID.
    ''' </summary>
    Private _ImageID As Integer = 0
    Private _DocumentID As Integer = 0
    Private _ImagePath As String = String.Empty
    Private _SourceTable As String = String.Empty
    Private _SourceID As Integer = 0
    Private _ImageFormat As String = String.Empty
    Private _ImageType As String = String.Empty
    Private _Comment As String = String.Empty
    Private _SequenceNumber As Integer = 0
    Private _CreateByUserID As Integer = 0
    ''' <summary>
    ''' Nothing assigned to a Date gives Date.MinValue, which is the value CreateDate and ModifyDate
    ''' hold until they are set.
    ''' </summary>
    Private _CreateDate As Date = Nothing
    Private _ModifyByUserID As Integer = 0
    Private _ModifyDate As Date = Nothing

#End Region

#Region " Constructor "
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Hands the database and global objects to ExciseBaseDataItem; the parameterless form above
    ''' calls the base with no arguments.
    ''' </summary>
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub
#End Region

#Region "Relationship/Reference Properties"
    <Bindable(False), ListBindable(False)>
    Public Overridable ReadOnly Property ParentImages() As cImages
        Get
            ' CType yields Nothing when there is no parent collection and throws
            ' InvalidCastException when the parent is not a cImages.
            ParentImages = CType(ParentCollection, cImages)
        End Get
    End Property
#End Region

#Region " Public Properties "
    ''' <summary>
    ''' The setter writes _ImageID directly without calling ValueChanged, unlike the ImageID setter,
    ''' so changing ID is not reported.
    ''' </summary>
    Public Overrides Property ID() As Integer
        Get
            Return _ImageID
        End Get
        Set(ByVal Value As Integer)
            _ImageID = Value
        End Set
    End Property
    ''' <summary>
    ''' This is the only column in the class whose first DBColumn argument is False, and the only
    ''' one flagged PrimaryKey.
    ''' </summary>
    <DBColumn(False, DbType.Int32, MaxLength:=4, Description:="ID For Image", PrimaryKey:=True, NativeType:="int", ColumnName:="ImageID", DefaultValue:="")> _
    Public Property ImageID() As Integer
        Get
            Return _ImageID
        End Get
        Set(ByVal Value As Integer)
            ' Each setter follows the same order: return early when the value is unchanged, reject
            ' over-long strings with MaxLengthExceededException, report the old and new values
            ' through ValueChanged, then store.
            If _ImageID = Value Then Exit Property
            ValueChanged("ImageID", _ImageID, Value)
            _ImageID = Value
        End Set
    End Property
    <DBColumn(True, DbType.Int32, MaxLength:=4, Description:="Document ID for the Image Collection", NativeType:="int", ColumnName:="DocumentID", DefaultValue:="")> _
    Public Property DocumentID() As Integer
        Get
            Return _DocumentID
        End Get
        Set(ByVal Value As Integer)
            If _DocumentID = Value Then Exit Property
            ValueChanged("DocumentID", _DocumentID, Value)
            _DocumentID = Value
        End Set
    End Property
    <DBColumn(True, DbType.AnsiString, MaxLength:=1000, Description:="File Path or BLOB for Blob field", NativeType:="varchar", ColumnName:="ImagePath", DefaultValue:="('')")> _
    Public Property ImagePath() As String
        Get
            Return _ImagePath
        End Get
        Set(ByVal Value As String)
            If _ImagePath = Value Then Exit Property
            ' The length check runs on the untrimmed value, so 1,001 characters with a trailing
            ' space still throw even though the trimmed text would fit.
            If Value.Length > 1000 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 1000, GetTableName, MethodBase.GetCurrentMethod.Name)
            ValueChanged("ImagePath", _ImagePath, Value)
            ' Only the stored value is trimmed; ValueChanged receives Value as passed.
            _ImagePath = Value.Trim
        End Set
    End Property
    <DBColumn(True, DbType.AnsiString, MaxLength:=64, Description:="", NativeType:="varchar", ColumnName:="SourceTable", DefaultValue:="('')")> _
    Public Property SourceTable() As String
        Get
            Return _SourceTable
        End Get
        Set(ByVal Value As String)
            If _SourceTable = Value Then Exit Property
            If Value.Length > 64 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 64, GetTableName, MethodBase.GetCurrentMethod.Name)
            ValueChanged("SourceTable", _SourceTable, Value)
            _SourceTable = Value.Trim
        End Set
    End Property
    <DBColumn(True, DbType.Int32, MaxLength:=4, Description:="", NativeType:="int", ColumnName:="SourceID", DefaultValue:="((0))")> _
    Public Property SourceID() As Integer
        Get
            Return _SourceID
        End Get
        Set(ByVal Value As Integer)
            If _SourceID = Value Then Exit Property
            ValueChanged("SourceID", _SourceID, Value)
            _SourceID = Value
        End Set
    End Property
    <DBColumn(True, DbType.AnsiStringFixedLength, MaxLength:=3, Description:="Image Format", NativeType:="char", ColumnName:="ImageFormat", DefaultValue:="('PDF')")> _
    Public Property ImageFormat() As String
        Get
            Return _ImageFormat
        End Get
        Set(ByVal Value As String)
            If _ImageFormat = Value Then Exit Property
            ' The three-character limit matches the char(3) column; SaveImageBlob truncates its
            ' format argument so it never hits this exception.
            If Value.Length > 3 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 3, GetTableName, MethodBase.GetCurrentMethod.Name)
            ValueChanged("ImageFormat", _ImageFormat, Value)
            _ImageFormat = Value.Trim
        End Set
    End Property
    <DBColumn(True, DbType.AnsiString, MaxLength:=50, Description:="Relates to the ImageTypes in tblLookup", NativeType:="varchar", ColumnName:="ImageType", DefaultValue:="")> _
    Public Property ImageType() As String
        Get
            Return _ImageType
        End Get
        Set(ByVal Value As String)
            If _ImageType = Value Then Exit Property
            If Value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 50, GetTableName, MethodBase.GetCurrentMethod.Name)
            ValueChanged("ImageType", _ImageType, Value)
            _ImageType = Value.Trim
        End Set
    End Property
    <DBColumn(True, DbType.AnsiString, MaxLength:=255, Description:="General Comment for this Image", NativeType:="varchar", ColumnName:="Comment", DefaultValue:="")> _
    Public Property Comment() As String
        Get
            Return _Comment
        End Get
        Set(ByVal Value As String)
            If _Comment = Value Then Exit Property
            If Value.Length > 255 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 255, GetTableName, MethodBase.GetCurrentMethod.Name)
            ValueChanged("Comment", _Comment, Value)
            _Comment = Value.Trim
        End Set
    End Property
    <DBColumn(True, DbType.Int32, MaxLength:=4, Description:="Link to next Image ID  in Page Sequence 0 means last image", NativeType:="int", ColumnName:="SequenceNumber", DefaultValue:="((0))")> _
    Public Property SequenceNumber() As Integer
        Get
            Return _SequenceNumber
        End Get
        Set(ByVal Value As Integer)
            If _SequenceNumber = Value Then Exit Property
            ValueChanged("SequenceNumber", _SequenceNumber, Value)
            _SequenceNumber = Value
        End Set
    End Property
    <DBColumn(True, DbType.Int32, MaxLength:=4, Description:="User ID that created this record", NativeType:="int", ColumnName:="CreateByUserID", DefaultValue:="((0))")> _
    Public Property CreateByUserID() As Integer
        Get
            Return _CreateByUserID
        End Get
        Set(ByVal Value As Integer)
            If _CreateByUserID = Value Then Exit Property
            ValueChanged("CreateByUserID", _CreateByUserID, Value)
            _CreateByUserID = Value
        End Set
    End Property
    <DBColumn(True, DbType.DateTime, MaxLength:=8, Description:="Date and Time of Record Creation", NativeType:="datetime", ColumnName:="CreateDate", DefaultValue:="(getdate())")> _
    Public Property CreateDate() As Date
        Get
            Return _CreateDate
        End Get
        Set(ByVal Value As Date)
            If _CreateDate = Value Then Exit Property
            ValueChanged("CreateDate", _CreateDate, Value)
            _CreateDate = Value
        End Set
    End Property
    <DBColumn(True, DbType.Int32, MaxLength:=4, Description:="User ID that last modified this record", NativeType:="int", ColumnName:="ModifyByUserID", DefaultValue:="((0))")> _
    Public Property ModifyByUserID() As Integer
        Get
            Return _ModifyByUserID
        End Get
        Set(ByVal Value As Integer)
            If _ModifyByUserID = Value Then Exit Property
            ValueChanged("ModifyByUserID", _ModifyByUserID, Value)
            _ModifyByUserID = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike CreateDate, whose DefaultValue is getdate(), this column declares no default.
    ''' </summary>
    <DBColumn(True, DbType.DateTime, MaxLength:=8, Description:="The last date/time this record was modified", NativeType:="datetime", ColumnName:="ModifyDate", DefaultValue:="")> _
    Public Property ModifyDate() As Date
        Get
            Return _ModifyDate
        End Get
        Set(ByVal Value As Date)
            ' Dates are compared with =, so a value that differs by even one tick counts as a
            ' change and is reported.
            If _ModifyDate = Value Then Exit Property
            ValueChanged("ModifyDate", _ModifyDate, Value)
            _ModifyDate = Value
        End Set
    End Property
#End Region

End Class
