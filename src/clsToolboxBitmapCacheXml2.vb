Imports Microsoft.VisualStudio.Shell.Design

''' <summary>
''' Keeps toolbox icons in memory and in an XML file under the roaming application data folder,
''' keyed by type full name, so each icon is extracted only once.
''' </summary>
Friend Class clsToolboxBitmapCacheXml2
    Implements IDisposable
    Private CacheFileName As String
    ''' <summary>
    ''' Every icon is drawn onto this canvas at x = 1, which gives a 16-pixel-wide image a
    ''' one-pixel left margin. The results are copies, so later draws leave cached bitmaps
    ''' unchanged.
    ''' </summary>
    Private Bmp1716 As New Bitmap(17, 16)
    Private Grap As Graphics = Graphics.FromImage(Bmp1716)
    Private ds As ToolboxBitmapCache
    Private Cache As New SortedDictionary(Of String, Bitmap)

    Public Sub New()
        MyBase.New()
        Dim BasePath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\MultiLang.Net"
        System.IO.Directory.CreateDirectory(BasePath)
        CacheFileName = BasePath & "\ToolboxBitmapCache.xml"

        ds = New ToolboxBitmapCache
        If IO.File.Exists(CacheFileName) Then
            ds.ReadXml(CacheFileName)
            Dim DeletedRows As Boolean = False
            ' Walks backwards so that a deleted row does not shift the rows still to visit.
            ' The last row for a ProgID wins, and earlier duplicates are dropped.
            For I As Integer = ds.ToolboxBitmap.Count - 1 To 0 Step -1
                Dim DsRow As ToolboxBitmapCache.ToolboxBitmapRow = ds.ToolboxBitmap(I)
                If Cache.ContainsKey(DsRow.ProgID) Then
                    DsRow.Delete()
                    DeletedRows = True
                Else
                    Dim Ar() As Byte = DsRow.Bitmap
                    Dim m As New System.IO.MemoryStream
                    m.Write(Ar, 0, Ar.Length)
                    ' The stream stays open because a Bitmap built from a stream needs it for
                    ' its lifetime. Bytes that are not a valid image throw here and fail the
                    ' constructor.
                    Dim Bmp As New Bitmap(m)
                    Cache.Add(DsRow.ProgID, Bmp)
                End If
            Next
            If DeletedRows Then
                ds.WriteXml(CacheFileName)
            End If
        Else
            ds.WriteXml(CacheFileName)
        End If
    End Sub

    Public Function ToolboxPicture(ByVal Comp As System.ComponentModel.IComponent) As Bitmap
        Dim T As Type = Comp.GetType
        Return ToolboxPictureFromType(T)
    End Function

    Public Function ToolboxPictureFromProgID(ByVal ProgID As String) As Bitmap
        Try
            If Cache.ContainsKey(ProgID) Then
                Return Cache(ProgID)
            End If
            ' An unresolved name gives Nothing, which ToolboxPictureFromType turns into a
            ' Nothing result without reaching this log.
            Dim T As Type = Type.GetType(ProgID)

            Return ToolboxPictureFromType(T)
        Catch ex As Exception
            Log("Error getting toolbox bitmap for {0}", ProgID)
            Return Nothing
        End Try
    End Function

    Public Function ToolboxPictureFromType(ByVal CompType As System.Type) As Bitmap
        Try
            ' Row 15 is the bottom row of a 16-pixel-high bitmap, and its left pixel sets the
            ' transparent colour. A shorter bitmap makes GetPixel throw, and the default icon
            ' is used instead.
            Const VB_Height As Integer = 15

            Dim Bmp17And16 As Bitmap = Nothing
            Dim Key As String = CompType.FullName
            If Cache.ContainsKey(Key) Then
                Return Cache(Key)
            End If

            Dim ToolboxAt As Type = GetType(ToolboxBitmapAttribute)
            Dim tba As ToolboxBitmapAttribute = TryCast(System.Attribute.GetCustomAttribute(CompType, ToolboxAt), ToolboxBitmapAttribute)
            Dim Bmp As Bitmap
            Dim FoundResource As Boolean = False
            If Not tba Is Nothing Then
                Grap.Clear(Color.White)
                Grap.DrawImage(tba.GetImage(CompType), 1, 0)
                Bmp17And16 = New Bitmap(Bmp1716)
                FoundResource = True
            Else
                Try
                    Dim Name As String = Key
                    ' These types are looked up under the resource name of a related control.
                    If Key = "System.Windows.Forms.MenuItem" Then
                        Name = "System.Windows.Forms.MenuStrip"
                    ElseIf Key = "System.Windows.Forms.ToolBarButton" Then
                        Name = "System.Windows.Forms.ToolBar"
                    ElseIf Key = "System.Windows.Forms.StatusBarPanel" Then
                        Name = "System.Windows.Forms.StatusBar"
                    End If
                    Using S As IO.Stream = Reflection.Assembly.GetAssembly(CompType).GetManifestResourceStream(Name & ".bmp")
                        If Not S Is Nothing Then
                            Bmp = New Bitmap(S)
                            Try
                                If Not Bmp Is Nothing Then
                                    Dim ColTranparent As Color = Bmp.GetPixel(0, VB_Height)
                                    Bmp.MakeTransparent(ColTranparent)
                                    Grap.Clear(Color.White)
                                    Grap.DrawImage(Bmp, 1, 0)
                                    Bmp17And16 = New Bitmap(Bmp1716)
                                    FoundResource = True
                                End If
                            Finally
                                Bmp.Dispose()
                            End Try
                        End If
                    End Using
                Catch
                End Try

            End If
            ' The default icon is cached only in memory, so the lookup is retried in the next
            ' session.
            If Not FoundResource Then
                ToolboxPictureFromType = My.Resources.Control
                Cache.Add(Key, ToolboxPictureFromType)
            Else
                ToolboxPictureFromType = Bmp17And16
                Cache.Add(Key, Bmp17And16)
                ' Stored as BMP bytes, the form the constructor reads back. The whole file is
                ' rewritten for every new icon.
                Dim m As New System.IO.MemoryStream
                Bmp17And16.Save(m, Imaging.ImageFormat.Bmp)
                Call ds.ToolboxBitmap.AddToolboxBitmapRow(Key, m.ToArray)
                ds.WriteXml(CacheFileName)
            End If
        Catch
            ' Also reached when CompType is Nothing.
            Return Nothing
        End Try

    End Function

#Region " IDisposable Support "

    'this class implements the IDisposable pattern for reliable usage

    ' To detect redundant calls
    Private disposed As Boolean = False

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) below.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ' Dispose(ByVal disposing As Boolean) executes in two distinct scenarios.
    ' If disposing equals true, the method has been called directly
    ' or indirectly by a user's code. Managed and unmanaged resources
    ' can be disposed.
    ' If disposing equals false, the method has been called by the 
    ' runtime from inside the finalizer and you should not reference 
    ' other objects. Only unmanaged resources can be disposed.
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Check to see if Dispose has already been called.
        If Not Me.disposed Then
            ' If disposing equals true, dispose all managed 
            ' and unmanaged resources.
            If disposing Then
                ' Dispose managed resources.
                If Not (ds Is Nothing) Then
                    ds.Dispose()
                    ds = Nothing
                End If
                If Not (Grap Is Nothing) Then
                    Grap.Dispose()
                    Grap = Nothing
                End If
                If Not (Bmp1716 Is Nothing) Then
                    Bmp1716.Dispose()
                    Bmp1716 = Nothing
                End If
            End If

            Me.disposed = True
        End If
        ' Note that this is not thread safe.
    End Sub

#End Region
End Class
