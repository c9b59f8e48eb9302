' Part of the Visual Studio stand-in (VsHost): reads and writes an MSBuild project file (classic or
' SDK-style) the way Visual Studio's project system does for the items and properties the package uses.
' Classic projects list every item; SDK-style projects include files by the default globs, changed
' through Include/Update/Remove elements. C++ project files also give their configurations' values.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Linq

''' <summary>One file item of a project: its item type, path and metadata.</summary>
Public Class ProjectFileItem
    Friend ReadOnly Owner As MsBuildProjectFile
    ''' <summary>The Include element of the item; Nothing for a file an SDK-style project includes by default.</summary>
    Friend Element As XElement

    Public Property ItemType As String
    Public Property FullPath As String

    Friend Sub New(owner As MsBuildProjectFile, itemType As String, fullPath As String, element As XElement)
        Me.Owner = owner
        Me.ItemType = itemType
        Me.FullPath = fullPath
        Me.Element = element
    End Sub

    ''' <summary>Path relative to the project folder, written with backslashes as MSBuild files are.</summary>
    Public ReadOnly Property RelativePath As String
        Get
            Return Owner.ToRelative(FullPath)
        End Get
    End Property

    Public Function GetMetadata(name As String) As String
        Return Owner.GetItemMetadata(Me, name)
    End Function

    Public Sub SetMetadata(name As String, value As String)
        Owner.SetItemMetadata(Me, name, value)
    End Sub
End Class

''' <summary>An MSBuild project file on disk: its properties and file items, written back on each change.</summary>
Public Class MsBuildProjectFile

    ''' <summary>Item types that are files shown in the project.</summary>
    Private Shared ReadOnly FileItemTypes As String() = {"Compile", "EmbeddedResource", "None", "Content", "Page", "ApplicationDefinition", "Resource", "PRIResource", "ClCompile", "ClInclude", "ResourceCompile"}

    Public ReadOnly FullName As String
    Public ReadOnly Directory As String
    Public ReadOnly IsSdkStyle As Boolean
    Public ReadOnly Items As New List(Of ProjectFileItem)
    ''' <summary>Folders the file names (Folder items), relative, without trailing separator.</summary>
    Public ReadOnly Folders As New List(Of String)

    Private ReadOnly mDoc As XDocument
    Private ReadOnly mNs As XNamespace
    Private ReadOnly mEncoding As Encoding
    Private ReadOnly mNewLine As String

    Public Sub New(fullName As String)
        Me.FullName = fullName
        Directory = Path.GetDirectoryName(fullName)
        Dim bytes = File.ReadAllBytes(fullName)
        Dim hasBom = bytes.Length >= 3 AndAlso bytes(0) = &HEF AndAlso bytes(1) = &HBB AndAlso bytes(2) = &HBF
        mEncoding = New UTF8Encoding(hasBom)
        Dim text = Encoding.UTF8.GetString(bytes, If(hasBom, 3, 0), bytes.Length - If(hasBom, 3, 0))
        mNewLine = If(text.Contains(vbCrLf), vbCrLf, vbLf)
        mDoc = XDocument.Parse(text, LoadOptions.PreserveWhitespace)
        mNs = mDoc.Root.Name.Namespace
        IsSdkStyle = mDoc.Root.Attribute("Sdk") IsNot Nothing OrElse mDoc.Root.Elements(mNs + "Sdk").Any()
        LoadItems()
    End Sub

    Private ReadOnly Property Language As String
        Get
            Return If(FullName.EndsWith(".csproj", StringComparison.OrdinalIgnoreCase), ".cs", ".vb")
        End Get
    End Property

#Region "Paths"
    ''' <summary>A path as the package passes it (backslashes, relative to the project, any case) made a full native path.</summary>
    Public Function ToFull(somePath As String) As String
        Dim p = somePath.Replace("\"c, Path.DirectorySeparatorChar).Replace("/"c, Path.DirectorySeparatorChar)
        If Not Path.IsPathRooted(p) Then p = Path.Combine(Directory, p)
        Return Path.GetFullPath(p)
    End Function

    ''' <summary>A full path made relative to the project folder ("..\" for files beside or above it), written with backslashes.</summary>
    Public Function ToRelative(fullPath As String) As String
        If SamePath(fullPath, Directory) Then Return ""
        Dim root = Directory.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim rel = If(fullPath.StartsWith(root, StringComparison.OrdinalIgnoreCase), fullPath.Substring(root.Length), Uri.UnescapeDataString(New Uri(root).MakeRelativeUri(New Uri(fullPath)).ToString()))
        Return rel.Replace("/"c, "\"c).Replace(Path.DirectorySeparatorChar, "\"c)
    End Function

    Private Shared Function SamePath(a As String, b As String) As Boolean
        Return String.Equals(a.TrimEnd("\"c, "/"c), b.TrimEnd("\"c, "/"c), StringComparison.OrdinalIgnoreCase)
    End Function
#End Region

#Region "Reading"
    Private Iterator Function ItemElements() As IEnumerable(Of XElement)
        For Each group In mDoc.Root.Elements(mNs + "ItemGroup")
            For Each e In group.Elements()
                Yield e
            Next
        Next
    End Function

    Private Sub LoadItems()
        If IsSdkStyle Then AddDefaultItems()
        For Each e In ItemElements()
            Dim type = e.Name.LocalName
            Dim include = CStr(e.Attribute("Include"))
            Dim remove = CStr(e.Attribute("Remove"))
            If type = "Folder" AndAlso include IsNot Nothing Then
                Folders.Add(include.TrimEnd("\"c, "/"c))
            ElseIf FileItemTypes.Contains(type) Then
                If include IsNot Nothing Then
                    For Each file In ExpandPattern(include)
                        ' An Include of a file the defaults already hold replaces that default item.
                        Items.RemoveAll(Function(i) i.Element Is Nothing AndAlso SamePath(i.FullPath, file))
                        Items.Add(New ProjectFileItem(Me, type, file, e))
                    Next
                ElseIf remove IsNot Nothing Then
                    Dim removed = ExpandPattern(remove)
                    Items.RemoveAll(Function(i) i.ItemType = type AndAlso removed.Any(Function(r) SamePath(r, i.FullPath)))
                End If
            End If
        Next
    End Sub

    ''' <summary>The files SDK-style projects include without listing them.</summary>
    Private Sub AddDefaultItems()
        If Not String.Equals(GetProperty("EnableDefaultItems"), "false", StringComparison.OrdinalIgnoreCase) Then
            Dim compile = Not String.Equals(GetProperty("EnableDefaultCompileItems"), "false", StringComparison.OrdinalIgnoreCase)
            Dim resources = Not String.Equals(GetProperty("EnableDefaultEmbeddedResourceItems"), "false", StringComparison.OrdinalIgnoreCase)
            Dim none = Not String.Equals(GetProperty("EnableDefaultNoneItems"), "false", StringComparison.OrdinalIgnoreCase)
            For Each file In ExpandPattern("**\*")
                Dim ext = Path.GetExtension(file).ToLowerInvariant()
                Dim type As String
                If ext = Language Then
                    type = If(compile, "Compile", Nothing)
                ElseIf ext = ".resx" Then
                    type = If(resources, "EmbeddedResource", Nothing)
                ElseIf ext.EndsWith("proj") OrElse ext = ".user" OrElse ext = ".sln" Then
                    type = Nothing
                Else
                    type = If(none, "None", Nothing)
                End If
                If type IsNot Nothing Then Items.Add(New ProjectFileItem(Me, type, file, Nothing))
            Next
        End If
    End Sub

    ''' <summary>Files an Include/Remove names: one path, or a pattern with * and **; several parts separated by ';'.</summary>
    Private Function ExpandPattern(pattern As String) As List(Of String)
        Dim result As New List(Of String)
        For Each part In pattern.Split(";"c).Select(Function(p) p.Trim()).Where(Function(p) p.Length > 0)
            If Not part.Contains("*") AndAlso Not part.Contains("?") Then
                result.Add(ToFull(part))
            ElseIf Not part.Contains("$(") Then
                Dim full = ToFull(part)
                Dim firstWild = full.IndexOfAny({"*"c, "?"c})
                Dim baseDir = full.Substring(0, full.LastIndexOf(Path.DirectorySeparatorChar, firstWild))
                If Not IO.Directory.Exists(baseDir) Then Continue For
                Dim regex = New Text.RegularExpressions.Regex("^" & Text.RegularExpressions.Regex.Escape(full).Replace("\*\*" & Text.RegularExpressions.Regex.Escape(Path.DirectorySeparatorChar.ToString()), "(.*/)?").Replace("\*", "[^/]*").Replace("\?", "[^/]") & "$", Text.RegularExpressions.RegexOptions.IgnoreCase)
                For Each file In IO.Directory.EnumerateFiles(baseDir, "*", SearchOption.AllDirectories)
                    Dim rel = file.Substring(Directory.Length).TrimStart(Path.DirectorySeparatorChar)
                    Dim topDir = rel.Split(Path.DirectorySeparatorChar)(0)
                    If rel.Contains(Path.DirectorySeparatorChar) AndAlso (topDir = "bin" OrElse topDir = "obj" OrElse topDir.StartsWith(".")) Then Continue For
                    If regex.IsMatch(file) Then result.Add(file)
                Next
            End If
        Next
        Return result
    End Function

    ''' <summary>The value of the first definition of a property (conditions are not evaluated).</summary>
    Public Function GetProperty(name As String) As String
        Dim e = mDoc.Root.Elements(mNs + "PropertyGroup").Elements(mNs + name).FirstOrDefault()
        Return If(e Is Nothing, Nothing, e.Value)
    End Function

    ''' <summary>The Include elements of an item type that is not a file (Reference, ProjectReference, PackageReference, Import).</summary>
    Public Function ItemElementsOf(itemType As String) As List(Of XElement)
        Return ItemElements().Where(Function(e) e.Name.LocalName = itemType AndAlso e.Attribute("Include") IsNot Nothing).ToList()
    End Function

    Friend Function GetItemMetadata(item As ProjectFileItem, name As String) As String
        For Each e In MetadataHolders(item)
            Dim attr = e.Attribute(name)
            If attr IsNot Nothing Then Return attr.Value
            Dim child = e.Element(mNs + name)
            If child IsNot Nothing Then Return child.Value
        Next
        Return Nothing
    End Function

    ''' <summary>The item's Include element and the Update elements that name it, last one first.</summary>
    Private Function MetadataHolders(item As ProjectFileItem) As List(Of XElement)
        Dim holders = ItemElements().Where(Function(e) e.Name.LocalName = item.ItemType AndAlso e.Attribute("Update") IsNot Nothing AndAlso
                                               ExpandPattern(CStr(e.Attribute("Update"))).Any(Function(p) SamePath(p, item.FullPath))).Reverse().ToList()
        If item.Element IsNot Nothing Then holders.Add(item.Element)
        Return holders
    End Function
#End Region

#Region "C++ configurations"
    ''' <summary>The configurations a C++ project file lists (its ProjectConfiguration items), e.g. "Debug|Win32".</summary>
    Public Function ProjectConfigurations() As List(Of String)
        Return ItemElementsOf("ProjectConfiguration").Select(Function(e) CStr(e.Attribute("Include"))).ToList()
    End Function

    ''' <summary>
    ''' A configuration's value: a property (tool Nothing) or an item definition's metadata (tool: its item
    ''' type, e.g. ClCompile), from the groups whose condition names the configuration, else from those
    ''' without condition; Nothing when none sets it.
    ''' </summary>
    Public Function GetConfigValue(config As String, tool As String, name As String) As String
        Return ConfigHolders(config, tool).Elements(mNs + name).FirstOrDefault()?.Value
    End Function

    ''' <summary>Sets a configuration's value in the group whose condition names it, added when missing.</summary>
    Public Sub SetConfigValue(config As String, tool As String, name As String, value As String)
        Dim groupName = mNs + If(tool Is Nothing, "PropertyGroup", "ItemDefinitionGroup")
        Dim group = mDoc.Root.Elements(groupName).FirstOrDefault(Function(g) String.Equals(CStr(g.Attribute("Condition"))?.Replace(" ", ""), ConfigCondition(config), StringComparison.OrdinalIgnoreCase))
        If group Is Nothing Then
            group = New XElement(groupName, New XAttribute("Condition", ConfigCondition(config)))
            Dim last = mDoc.Root.Elements(groupName).LastOrDefault()
            If last Is Nothing Then AddIndented(mDoc.Root, group) Else last.AddAfterSelf(New XText(Indent(last)), group)
        End If
        Dim holder = If(tool Is Nothing, group, group.Element(mNs + tool))
        If holder Is Nothing Then
            holder = New XElement(mNs + tool)
            AddIndented(group, holder)
        End If
        Dim e = holder.Element(mNs + name)
        If e Is Nothing Then
            e = New XElement(mNs + name)
            AddIndented(holder, e)
        End If
        e.Value = If(value, "")
        Save()
    End Sub

    Private Shared Function ConfigCondition(config As String) As String
        Return "'$(Configuration)|$(Platform)'=='" & config & "'"
    End Function

    Private Shared Function GroupOf(holder As XElement, tool As String) As XElement
        Return If(tool Is Nothing, holder, holder.Parent)
    End Function

    ''' <summary>The PropertyGroups (tool Nothing) or the tool's elements of the ItemDefinitionGroups for the configuration, those naming it first.</summary>
    Private Function ConfigHolders(config As String, tool As String) As List(Of XElement)
        Dim groups = mDoc.Root.Elements(mNs + If(tool Is Nothing, "PropertyGroup", "ItemDefinitionGroup")).Where(
            Function(g) g.Attribute("Condition") Is Nothing OrElse String.Equals(CStr(g.Attribute("Condition")).Replace(" ", ""), ConfigCondition(config), StringComparison.OrdinalIgnoreCase))
        Dim holders = If(tool Is Nothing, groups, groups.Elements(mNs + tool))
        Return holders.OrderBy(Function(h) GroupOf(h, tool).Attribute("Condition") Is Nothing).ToList()
    End Function
#End Region

#Region "Writing"
    Public Sub SetProperty(name As String, value As String)
        Dim e = mDoc.Root.Elements(mNs + "PropertyGroup").Elements(mNs + name).FirstOrDefault()
        If e Is Nothing Then
            Dim group = mDoc.Root.Elements(mNs + "PropertyGroup").FirstOrDefault(Function(g) g.Attribute("Condition") Is Nothing)
            If group Is Nothing Then
                group = New XElement(mNs + "PropertyGroup")
                AddIndented(mDoc.Root, group)
            End If
            e = New XElement(mNs + name)
            AddIndented(group, e)
        End If
        e.Value = If(value, "")
        Save()
    End Sub

    ''' <summary>Adds a file item of this type to the project file.</summary>
    Public Function AddItem(itemType As String, fullPath As String) As ProjectFileItem
        Dim item As New ProjectFileItem(Me, itemType, fullPath, Nothing)
        If Not (IsSdkStyle AndAlso DefaultTypeOf(fullPath) = itemType) Then
            item.Element = NewItemElement(itemType, "Include", item.RelativePath)
            If IsSdkStyle AndAlso Not ItemElements().Any(Function(x) x.Name.LocalName = DefaultTypeOf(fullPath) AndAlso x.Attribute("Remove") IsNot Nothing AndAlso SamePath(ToFull(CStr(x.Attribute("Remove"))), fullPath)) Then
                NewItemElement(DefaultTypeOf(fullPath), "Remove", item.RelativePath)
            End If
        End If
        ' An SDK-style file removed earlier by a Remove element comes back.
        For Each e In ItemElements().Where(Function(x) x.Name.LocalName = itemType AndAlso x.Attribute("Remove") IsNot Nothing AndAlso SamePath(ToFull(CStr(x.Attribute("Remove"))), fullPath)).ToList()
            RemoveElement(e)
        Next
        Items.Add(item)
        Save()
        Return item
    End Function

    ''' <summary>Adds an item that names no file of the project, e.g. a ProjectReference.</summary>
    Public Sub AddReferenceItem(itemType As String, include As String)
        NewItemElement(itemType, "Include", include)
        Save()
    End Sub

    Public Sub AddFolder(relativeFolder As String)
        Dim rel = relativeFolder.TrimEnd("\"c, "/"c).Replace("/"c, "\"c)
        If Folders.Any(Function(f) SamePath(f, rel)) Then Return
        Folders.Add(rel)
        NewItemElement("Folder", "Include", rel & "\")
        Save()
    End Sub

    ''' <summary>Takes a folder's Folder element out of the project file (its files are removed one by one).</summary>
    Public Sub RemoveFolder(fullFolder As String)
        Dim rel = ToRelative(fullFolder.TrimEnd(Path.DirectorySeparatorChar))
        Folders.RemoveAll(Function(f) SamePath(f, rel))
        For Each e In ItemElementsOf("Folder").Where(Function(x) SamePath(CStr(x.Attribute("Include")), rel)).ToList()
            RemoveElement(e)
        Next
        Save()
    End Sub

    ''' <summary>Takes the item out of the project file; the file on disk stays.</summary>
    Public Sub RemoveItem(item As ProjectFileItem)
        For Each e In MetadataHolders(item).Where(Function(x) x IsNot item.Element)
            RemoveElement(e)
        Next
        If item.Element IsNot Nothing Then
            Dim include = CStr(item.Element.Attribute("Include"))
            If ExpandPattern(include).Count <= 1 AndAlso Not include.Contains("*") Then RemoveElement(item.Element) Else NewItemElement(item.ItemType, "Remove", item.RelativePath)
        ElseIf IsSdkStyle Then
            NewItemElement(item.ItemType, "Remove", item.RelativePath)
        End If
        Items.Remove(item)
        Save()
    End Sub

    ''' <summary>Changes the item's type (its build action), keeping its metadata.</summary>
    Public Sub SetItemType(item As ProjectFileItem, newType As String)
        If item.ItemType = newType Then Return
        Dim metadata = MetadataHolders(item).SelectMany(Function(e) e.Elements()).GroupBy(Function(m) m.Name.LocalName).Select(Function(g) g.First()).ToList()
        RemoveItem(item)
        Dim added = AddItem(newType, item.FullPath)
        Items.Remove(added)
        item.ItemType = newType
        item.Element = added.Element
        Items.Add(item)
        For Each m In metadata
            SetItemMetadata(item, m.Name.LocalName, m.Value)
        Next
        Save()
    End Sub

    ''' <summary>Sets (or, with an empty value, removes) a metadata value of the item.</summary>
    Friend Sub SetItemMetadata(item As ProjectFileItem, name As String, value As String)
        For Each e In MetadataHolders(item)
            e.Attribute(name)?.Remove()
            Dim child = e.Element(mNs + name)
            If child IsNot Nothing Then RemoveElement(child)
        Next
        If Not String.IsNullOrEmpty(value) Then
            Dim holder = item.Element
            If holder Is Nothing Then holder = If(MetadataHolders(item).FirstOrDefault(), NewItemElement(item.ItemType, "Update", item.RelativePath))
            AddIndented(holder, New XElement(mNs + name, value))
        End If
        Save()
    End Sub

    Private Function DefaultTypeOf(fullPath As String) As String
        If Not IsSdkStyle Then Return Nothing
        Dim ext = Path.GetExtension(fullPath).ToLowerInvariant()
        If ext = Language Then Return "Compile"
        If ext = ".resx" Then Return "EmbeddedResource"
        Return "None"
    End Function

    Private Function NewItemElement(itemType As String, attribute As String, relativePath As String) As XElement
        Dim e As New XElement(mNs + itemType, New XAttribute(attribute, relativePath))
        Dim group = mDoc.Root.Elements(mNs + "ItemGroup").FirstOrDefault(Function(g) g.Attribute("Condition") Is Nothing AndAlso g.Elements(mNs + itemType).Any())
        If group Is Nothing Then
            group = New XElement(mNs + "ItemGroup")
            AddIndented(mDoc.Root, group)
        End If
        AddIndented(group, e)
        Return e
    End Function

    ''' <summary>The line break and spaces before an element.</summary>
    Private Function Indent(e As XElement) As String
        Dim ws = TryCast(e.PreviousNode, XText)
        If ws IsNot Nothing AndAlso ws.Value.Trim().Length = 0 Then Return ws.Value
        Return mNewLine & New String(" "c, 2 * e.Ancestors().Count())
    End Function

    ''' <summary>Adds a child after the last element of the parent, indented like the file.</summary>
    Private Sub AddIndented(parent As XElement, child As XElement)
        Dim last = parent.Elements().LastOrDefault()
        If last IsNot Nothing Then
            last.AddAfterSelf(New XText(Indent(last)), child)
        Else
            parent.Nodes().OfType(Of XText)().ToList().ForEach(Sub(t) t.Remove())
            parent.Add(New XText(Indent(parent) & "  "), child, New XText(Indent(parent)))
        End If
    End Sub

    Private Sub RemoveElement(e As XElement)
        Dim parent = e.Parent
        Dim ws = TryCast(e.PreviousNode, XText)
        If ws IsNot Nothing AndAlso ws.Value.Trim().Length = 0 Then ws.Remove()
        e.Remove()
        If parent IsNot Nothing AndAlso parent.Name.LocalName = "ItemGroup" AndAlso Not parent.Elements().Any() AndAlso parent.Attribute("Condition") Is Nothing Then
            RemoveElement(parent)
        End If
    End Sub

    Public Sub Save()
        Dim settings As New XmlWriterSettings With {.Encoding = mEncoding, .OmitXmlDeclaration = mDoc.Declaration Is Nothing}
        Using writer = XmlWriter.Create(FullName, settings)
            mDoc.Save(writer)
        End Using
    End Sub
#End Region

End Class
