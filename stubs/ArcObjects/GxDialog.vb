' Stands in for the host's API (ArcObjects): the catalog dialog as a plain WinForms dialog that asks
' for a folder and a name, the catalog objects it returns (files and folders on disk) and the
' object filters, which only carry their names.
Imports System.IO
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.esriSystem

Namespace ESRI.ArcGIS.Catalog

    ''' <summary>A file or folder; its category follows what lies at the path.</summary>
    Public Class GxObject
        Implements IGxObject
        Private ReadOnly m_path As String
        Public Sub New(ByVal fullPath As String)
            m_path = fullPath
        End Sub
        Public ReadOnly Property FullName() As String Implements IGxObject.FullName
            Get
                Return m_path
            End Get
        End Property
        Public ReadOnly Property Name() As String Implements IGxObject.Name
            Get
                Return Path.GetFileName(m_path)
            End Get
        End Property
        Public ReadOnly Property Category() As String Implements IGxObject.Category
            Get
                ' The category is guessed from the path alone: a folder holding tdenv.adf is a TIN
                ' dataset, any other folder is a folder, and files are named by extension. The
                ' library's catalog instead asks each object's own Gx class.
                If File.Exists(Path.Combine(m_path, "tdenv.adf")) Then Return "TIN Dataset"
                If Directory.Exists(m_path) Then Return "Folder"
                Select Case Path.GetExtension(m_path).ToLowerInvariant()
                    Case ".shp" : Return "Shapefile"
                    Case ".asc" : Return "Raster Dataset"
                    Case ".txt" : Return "Text File"
                    Case ".dbf" : Return "dBASE Table"
                    Case Else : Return "File"
                End Select
            End Get
        End Property
        ''' <summary>
        ''' Every object here reports the same ClassID, the GUID of this stub class, where the
        ''' library's catalog objects report the class of their own kind, such as a shapefile or a
        ''' folder.
        ''' </summary>
        Public ReadOnly Property ClassID() As UID Implements IGxObject.ClassID
            Get
                Return New UID With {.Value = "{" & GetType(GxObject).GUID.ToString().ToUpperInvariant() & "}"}
            End Get
        End Property
        Public ReadOnly Property IsValid() As Boolean Implements IGxObject.IsValid
            Get
                Return File.Exists(m_path) OrElse Directory.Exists(m_path)
            End Get
        End Property
        Public ReadOnly Property InternalObjectName() As IName Implements IGxObject.InternalObjectName
            Get
                Return New Geodatabase.DatasetName With {.m_name = Name}
            End Get
        End Property
    End Class

    Friend Class EnumGxObject
        Implements IEnumGxObject
        Private ReadOnly m_items As List(Of IGxObject)
        Private m_pos As Integer
        Public Sub New(ByVal items As IEnumerable(Of IGxObject))
            m_items = items.ToList()
        End Sub
        Public Sub Reset() Implements IEnumGxObject.Reset
            m_pos = 0
        End Sub
        Public Function [Next]() As IGxObject Implements IEnumGxObject.Next
            If m_pos >= m_items.Count Then Return Nothing
            m_pos += 1
            Return m_items(m_pos - 1)
        End Function
    End Class

    ''' <summary>
    ''' These filters carry only a Name, built from the type name; for GxFilterTextFilesClass it is
    ''' "TextFiles". The library's filters also decide which objects the dialog shows and which the
    ''' user may choose, which nothing does here.
    ''' </summary>
    Public MustInherit Class GxFilter
        Implements IGxObjectFilter
        Public ReadOnly Property Name() As String Implements IGxObjectFilter.Name
            Get
                Dim n = [GetType]().Name.Substring("GxFilter".Length)
                Return n.Substring(0, n.Length - "Class".Length)
            End Get
        End Property
    End Class
    Public Class GxFilterFeatureClassesClass
        Inherits GxFilter
    End Class
    Public Class GxFilterWorkspacesClass
        Inherits GxFilter
    End Class
    Public Class GxFilterBasicTypesClass
        Inherits GxFilter
    End Class
    Public Class GxFilterTINDatasetsClass
        Inherits GxFilter
    End Class
    Public Class GxFilterTextFilesClass
        Inherits GxFilter
    End Class
    Public Class GxFilterdBASEFilesClass
        Inherits GxFilter
    End Class

    Friend Class GxCatalog
        Implements IGxCatalog
        Friend Selected As IGxObject
        Public ReadOnly Property SelectedObject() As IGxObject Implements IGxCatalog.SelectedObject
            Get
                Return Selected
            End Get
        End Property
    End Class
End Namespace

Namespace ESRI.ArcGIS.CatalogUI

    Public Class GxDialogClass
        Implements IGxDialog, IGxObjectFilterCollection
        ''' <summary>The folder last chosen, where the next dialog starts.</summary>
        Private Shared s_lastFolder As String = Directory.GetCurrentDirectory()
        Private m_filter As IGxObjectFilter, m_title As String = "", m_multi As Boolean, m_name As String = ""
        Private m_final As IGxObject
        Private ReadOnly m_catalog As New GxCatalog

        Public Property ObjectFilter() As IGxObjectFilter Implements IGxDialog.ObjectFilter
            Get
                Return m_filter
            End Get
            Set(ByVal v As IGxObjectFilter)
                m_filter = v
            End Set
        End Property
        Public Sub AddFilter(ByVal filter As IGxObjectFilter, ByVal defaultFilter As Boolean) Implements IGxObjectFilterCollection.AddFilter
            If defaultFilter OrElse m_filter Is Nothing Then m_filter = filter
        End Sub
        Public Property Title() As String Implements IGxDialog.Title
            Get
                Return m_title
            End Get
            Set(ByVal v As String)
                m_title = v
            End Set
        End Property
        Public Property AllowMultiSelect() As Boolean Implements IGxDialog.AllowMultiSelect
            Get
                Return m_multi
            End Get
            Set(ByVal v As Boolean)
                m_multi = v
            End Set
        End Property
        Public Property Name() As String Implements IGxDialog.Name
            Get
                Return m_name
            End Get
            Set(ByVal v As String)
                m_name = v
            End Set
        End Property
        Public ReadOnly Property FinalLocation() As IGxObject Implements IGxDialog.FinalLocation
            Get
                Return m_final
            End Get
        End Property
        Public ReadOnly Property InternalCatalog() As IGxCatalog Implements IGxDialog.InternalCatalog
            Get
                Return m_catalog
            End Get
        End Property

        ''' <summary>
        ''' parentWindow is ignored in both DoModalSave and DoModalOpen, unlike the library's
        ''' dialog, which uses it as its owner window.
        ''' </summary>
        Public Function DoModalSave(ByVal parentWindow As Integer) As Boolean Implements IGxDialog.DoModalSave
            Return Ask(True)
        End Function
        ''' <summary>The selection is the chosen folder joined with the name, or the folder alone.</summary>
        Public Function DoModalOpen(ByVal parentWindow As Integer, ByRef Selection As IEnumGxObject) As Boolean Implements IGxDialog.DoModalOpen
            If Not Ask(False) Then Return False
            Selection = New EnumGxObject(New IGxObject() {m_catalog.Selected})
            Return True
        End Function

        ''' <summary>Asks for a folder and a name; OK sets FinalLocation, Name and the selected object.</summary>
        Private Function Ask(ByVal nameNeeded As Boolean) As Boolean
            Using f As New Form, folder As New TextBox, name As New TextBox, browse As New Button, ok As New Button, cancel As New Button
                f.Text = m_title
                f.FormBorderStyle = FormBorderStyle.FixedDialog
                f.ClientSize = New Drawing.Size(420, 110)
                f.Controls.Add(New Label With {.Text = "Folder:", .Location = New Drawing.Point(8, 12), .AutoSize = True})
                folder.SetBounds(70, 8, 300, 22) : folder.Text = s_lastFolder
                browse.SetBounds(376, 7, 36, 24) : browse.Text = "..."
                f.Controls.Add(New Label With {.Text = If(m_filter Is Nothing, "Name:", "Name (" & m_filter.Name & "):"), .Location = New Drawing.Point(8, 44), .AutoSize = True})
                name.SetBounds(140, 40, 272, 22) : name.Text = m_name
                ok.SetBounds(256, 76, 75, 26) : ok.Text = "OK" : ok.DialogResult = DialogResult.OK
                cancel.SetBounds(337, 76, 75, 26) : cancel.Text = "Cancel" : cancel.DialogResult = DialogResult.Cancel
                f.Controls.AddRange(New Control() {folder, browse, name, ok, cancel})
                f.AcceptButton = ok : f.CancelButton = cancel
                AddHandler browse.Click, Sub()
                                             Using fb As New FolderBrowserDialog With {.SelectedPath = folder.Text}
                                                 If fb.ShowDialog(f) = DialogResult.OK Then folder.Text = fb.SelectedPath
                                             End Using
                                         End Sub
                ' Neither the folder nor the joined name is checked to exist or to match the
                ' filter, and AllowMultiSelect has no effect, so DoModalOpen always yields one
                ' object. The library's dialog lets the user pick only existing catalog items that
                ' pass the filter.
                If f.ShowDialog() <> DialogResult.OK OrElse folder.Text.Trim() = "" OrElse (nameNeeded AndAlso name.Text.Trim() = "") Then Return False
                s_lastFolder = folder.Text.Trim()
                m_name = name.Text.Trim()
                m_final = New GxObject(s_lastFolder)
                m_catalog.Selected = If(m_name = "", m_final, New GxObject(Path.Combine(s_lastFolder, m_name)))
                Return True
            End Using
        End Function
    End Class
End Namespace
