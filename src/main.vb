' Moves settings between an XML document and WinForms controls, and adds a few supporting types.
' Each xml_load_* routine takes a load flag. When it is true, the text at an XPath under dom is
' read into the control; when it is false, the control's value is written back, creating the
' element if it is missing. ComboBox items are expected to be LabelValue pairs, so the shown label
' and the stored value can differ. The file also holds a comparer that orders VideoClip objects by
' t0, a sensor record and sequential-layout interop structures.
Imports System.IO, System.Collections.Generic, System.Collections, System.Globalization, System.Text
Imports System.Runtime.InteropServices
Imports System.Xml, System.Text.RegularExpressions

Public Class videoclip_compare
    Implements IComparer
    Public Sub New()
    End Sub
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim clipX As VideoClip = x
        Dim clipY As VideoClip = y
        ' Only t0 decides the order; clips with equal t0 compare as 0, so their relative order is
        ' left to the sort.
        If clipX.t0 = clipY.t0 Then Return 0 Else Return IIf(clipX.t0 < clipY.t0, -1, 1)
    End Function
End Class

Public Structure sensor
    Dim name As String
    Dim display_bar As Integer
    Dim label As String
    Dim icon As Integer
    Dim markerChar As Char
    Dim markerColour As String
    Dim last_t1 As Double
    Dim last_val As [Single]
End Structure

''' <summary>
''' ToString returns Label, so a ComboBox shows the label while Value is what gets stored in XML.
''' </summary>
Public Class LabelValue
    Public Label As String
    Public Value As Object
    Public Sub New(ByVal label As String, ByVal value As Object)
        Me.Label = label
        Me.Value = value
    End Sub
    Public Overrides Function ToString() As String
        Return Label
    End Function
End Class
Module xml_util
    Public Function xml_add_node(ByVal dom As XmlNode, ByVal name As String) As XmlNode
        Dim el As XmlNode
        el = dom.OwnerDocument.CreateElement(name)
        dom.AppendChild(el)
        Return el
    End Function
    Public Sub xml_add_attr(ByVal dom As XmlNode, ByVal name As String, ByVal val As String)
        Dim attr As XmlAttribute
        attr = dom.OwnerDocument.CreateAttribute(name)
        attr.Value = val
        dom.Attributes.SetNamedItem(attr)
    End Sub
    ''' <summary>
    ''' path serves both as the XPath for the lookup and as the element name on creation, so
    ''' creation only works when path is a valid element name such as a single child name.
    ''' </summary>
    Public Function xml_find_or_create_node(ByVal dom As XmlNode, ByVal path As String) As XmlNode
        Dim node As XmlNode
        node = dom.SelectSingleNode(path)
        If node Is Nothing Then
            node = dom.OwnerDocument.CreateElement(path)
            dom.AppendChild(node)
        End If
        Return node
    End Function
    Public Sub xml_load_text(ByVal load As Boolean, ByVal dom As XmlNode, ByVal path As String, ByVal ctl As Control)
        Dim n As Integer, val As String
        If load Then
            ' A missing node makes SelectSingleNode return Nothing, and reading InnerText then
            ' throws; the catch turns that into an empty value.
            Try
                val = dom.SelectSingleNode(path).InnerText
            Catch err As Exception
                val = ""
            End Try
            ' This is true when ctl's runtime type is ComboBox or one of its base classes; a class
            ' derived from ComboBox takes the Text branch instead.
            If ctl.GetType.IsInstanceOfType(New ComboBox) Then
                Dim cb As ComboBox = ctl
                Dim li As LabelValue
                cb.SelectedIndex = -1
                For n = 0 To cb.Items.Count - 1
                    li = cb.Items(n)
                    ' A match on either the stored value or the label counts, and each item must
                    ' be a LabelValue or the cast throws.
                    If li.Value.ToString = val Or li.Label = val Then
                        cb.SelectedIndex = n
                        Exit For
                    End If
                Next
                ' An unknown value is inserted at the top as its own label and selected, so it
                ' survives a load and save round trip.
                If cb.SelectedIndex < 0 Then
                    cb.Items.Insert(0, New LabelValue(val, val))
                    cb.SelectedIndex = 0
                End If
            Else
                ctl.Text = val
            End If
        Else
            ' On save, the text is mapped from label back to value; text that matches no label is
            ' stored as typed.
            val = ctl.Text
            If ctl.GetType.IsInstanceOfType(New ComboBox) Then
                Dim cb As ComboBox = ctl
                Dim li As LabelValue
                For n = 0 To cb.Items.Count - 1
                    li = cb.Items(n)
                    If li.Label = val Then
                        val = li.Value.ToString
                        Exit For
                    End If
                Next
            End If
            xml_find_or_create_node(dom, path).InnerText = val
        End If
    End Sub
    ''' <summary>
    ''' Fills the list with one LabelValue per matching node, with label equal to value; when load
    ''' is false nothing happens.
    ''' </summary>
    Public Sub xml_load_list(ByVal load As Boolean, ByVal dom As XmlNode, ByVal path As String, ByVal ctl As ComboBox)
        Dim nl As XmlNodeList, n As Integer, val As String
        If load Then
            ctl.Items.Clear()
            nl = dom.SelectNodes(path)
            For n = 0 To nl.Count - 1
                val = nl.Item(n).InnerText
                ctl.Items.Add(New LabelValue(val, val))
            Next
        End If
    End Sub
    ''' <summary>
    ''' Loading resets the range to min..max and then widens it so a stored value outside it can
    ''' still be shown, e.g. min 0, max 10, stored 15 gives Maximum 15 and Value 15. Missing or
    ''' non-numeric text throws and is ignored.
    ''' </summary>
    Public Sub xml_load_trackbar(ByVal load As Boolean, ByVal dom As XmlNode, ByVal path As String, ByVal ctl As TrackBar, ByVal min As Long, ByVal max As Long)
        If Not load Then
            xml_find_or_create_node(dom, path).InnerText = ctl.Value
        Else
            Dim val As String
            ctl.Minimum = min
            ctl.Maximum = max
            Try
                val = dom.SelectSingleNode(path).InnerText
                If (val > ctl.Maximum) Then ctl.Maximum = val
                If (val < ctl.Minimum) Then ctl.Minimum = val
                ctl.Value = val
            Catch err As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Works like xml_load_trackbar but reserves the position one below min to mean disabled.
    ''' Example: min 1, max 10, disabled -1 sets Minimum 0; a stored -1 puts the slider at 0, and
    ''' saving at 0 writes -1.
    ''' </summary>
    Public Sub xml_load_trackbarEx(ByVal load As Boolean, ByVal dom As XmlNode, ByVal path As String, ByVal ctl As TrackBar, ByVal min As Long, ByVal max As Long, ByVal disabled As Long)
        If Not load Then
            If (ctl.Value = ctl.Minimum) Then
                xml_find_or_create_node(dom, path).InnerText = disabled
            Else
                xml_find_or_create_node(dom, path).InnerText = ctl.Value
            End If
        Else
            Dim val As String
            ctl.Minimum = min - 1
            ctl.Maximum = max
            Try
                val = dom.SelectSingleNode(path).InnerText
                If (val > ctl.Maximum) Then ctl.Maximum = val
                ' A stored value below the range lowers Minimum to one below it, keeping the
                ' disabled slot beneath the lowest real value: stored -3 gives Minimum -4 and
                ' Value -3.
                If (val < ctl.Minimum And val <> disabled) Then ctl.Minimum = val - 1
                If (val = disabled) Then
                    ctl.Value = ctl.Minimum
                Else
                    ctl.Value = val
                End If
            Catch err As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Empty or missing text selects the first item. An unmatched value is appended and selected
    ''' when add_missing is set; otherwise the first item is chosen. Saving writes nothing when no
    ''' item is selected.
    ''' </summary>
    Public Sub xml_load_combo(ByVal load As Boolean, ByVal dom As XmlNode, ByVal path As String, ByVal ctl As ComboBox, Optional ByVal add_missing As Boolean = False)
        If load Then
            Dim val As String = "", lv As LabelValue, n As Integer
            Try
                val = dom.SelectSingleNode(path).InnerText
            Catch err As Exception
            End Try

            If val = "" Then
                'dom->val == '' - assume they want 1st item
                If (ctl.Items.Count > 0) Then
                    ctl.SelectedIndex = 0
                End If
            Else
                ' Items that are not LabelValue throw on the cast and are skipped.
                For n = 0 To ctl.Items.Count - 1
                    Try
                        lv = ctl.Items(n)
                        If lv.Value.ToString = val Then
                            ctl.SelectedIndex = n
                            Exit For
                        End If
                    Catch err As Exception
                    End Try
                Next
                ' A loop that runs to the end leaves n equal to Items.Count, while Exit For leaves
                ' n at the matching index, so this test detects no match.
                If n >= ctl.Items.Count Then
                    'val not found in options
                    If (add_missing) Then
                        ctl.Items.Add(New LabelValue(val, val))
                        ctl.SelectedIndex = ctl.Items.Count - 1
                    ElseIf ctl.Items.Count > 0 Then
                        ctl.SelectedIndex = 0
                    End If
                End If
            End If
        Else
            If Not ctl.SelectedItem Is Nothing Then
                Dim lv As LabelValue = ctl.SelectedItem
                xml_find_or_create_node(dom, path).InnerText = lv.Value.ToString
            End If
        End If
    End Sub

End Module
''' <summary>
''' Follows the field order of the C runtime tm struct for marshalling; in that convention tm_mon
''' counts from 0 and tm_year from 1900.
''' </summary>
<StructLayout(LayoutKind.Sequential)> Friend Structure struct_tm
    Public tm_sec As Integer
    Public tm_min As Integer
    Public tm_hour As Integer
    Public tm_mday As Integer
    Public tm_mon As Integer
    Public tm_year As Integer
    Public tm_wday As Integer
    Public tm_yday As Integer
    Public tm_isdst As Integer
End Structure
Public Class gdi
    ''' <summary>
    ''' The Windows RECT layout: edges in pixels.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure
End Class
