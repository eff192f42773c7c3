' Edits the quantity and description stored for one barcode in barcdata.xml, a file of item
' elements under a Scanned root. On load it reads the file, or creates it with an empty root, and
' fills the fields from the first item whose barcode attribute equals the barcode box. The OK
' toolbar button then rewrites that item or appends a new one, saves the whole document and closes
' with OK, while Cancel closes without saving. The match uses whatever barcodeTextBox holds when
' Load runs, so it has to be set before the form is shown.
Option Strict On

Imports System.Xml

Public Class QuantityForm

    ''' <summary>
    ''' Filled in Load and then edited and saved by btnOK_Click; both methods work on this one
    ''' instance.
    ''' </summary>
    Friend xmlDoc As XmlDocument
    ''' <summary>
    ''' True once Load finds an item with the current barcode; btnOK_Click uses it to choose between
    ''' updating that item and appending a new one.
    ''' </summary>
    Friend bModified As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        xmlDoc = New XmlDocument()
    End Sub

#Region "Form handling functions"

    Private Sub descriptionTextBox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles descriptionTextBox.GotFocus
        Try
            ' The soft input panel shows only while the description or quantity field has focus
            ' and is hidden again on LostFocus.
            InputPanel1.Enabled = True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub descriptionTextBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles descriptionTextBox.LostFocus
        Try
            InputPanel1.Enabled = False
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub numericUpDownQuant_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles numericUpDownQuant.GotFocus
        Try
            InputPanel1.Enabled = True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub numericUpDownQuant_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles numericUpDownQuant.LostFocus
        Try
            InputPanel1.Enabled = False
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub numericUpDownQuant_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles numericUpDownQuant.Validating
        Try
            ' Reads Text rather than Value, so typed input that does not parse falls into the
            ' Catch; e.Cancel is never set, so focus still leaves the field.
            Dim nQuantity As Int32 = Convert.ToInt32(numericUpDownQuant.Text)
            If (nQuantity > 1000 Or nQuantity < 0) Then
                MessageBox.Show("Quantity needs to be between 0..1000", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                ' Out-of-range values are clamped to the nearer bound, e.g. 1500 becomes 1000 and
                ' -3 becomes 0.
                If (nQuantity > 1000) Then
                    numericUpDownQuant.Text = "1000"
                Else
                    numericUpDownQuant.Text = "0"
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Invalid input for quantity", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            ' Unparseable text such as "abc" resets to 1 rather than to either bound.
            numericUpDownQuant.Text = "1"
        End Try
    End Sub

    Private Sub QuantityForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            bModified = False
            descriptionTextBox.Text = ""
            numericUpDownQuant.Text = "0"
            ' Appended only when no file exists, so a new file holds just an empty Scanned root.
            Dim xmlScanned As XmlElement = xmlDoc.CreateElement("Scanned")

            If (System.IO.File.Exists("barcdata.xml")) Then
                xmlDoc.Load("barcdata.xml")

                Dim list As XmlNodeList = xmlDoc.GetElementsByTagName("item")
                ' Exit For stops at the first match, so with duplicate barcodes only the earliest
                ' item is shown here and later updated by OK.
                For Each element As XmlElement In list

                    If (element.GetAttribute("barcode").CompareTo(barcodeTextBox.Text) = 0) Then
                        bModified = True
                        ' Each item holds quantity first and description second, the layout
                        ' btnOK_Click writes. A description saved empty loads back with no text
                        ' child, so its InnerText is used.
                        Dim node As XmlNode = element.FirstChild
                        numericUpDownQuant.Text = node.FirstChild.Value
                        node = node.NextSibling
                        descriptionTextBox.Text = node.InnerText
                        Exit For
                    End If
                Next

            Else
                xmlDoc.AppendChild(xmlScanned)
                ' Saving right away gives the document a root, which btnOK_Click needs for its
                ' DocumentElement append.
                xmlDoc.Save("barcdata.xml")
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub ToolBar1_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar1.ButtonClick
        ' The button's index picks the action: 0 is OK, 1 is Cancel, and any other button does
        ' nothing.
        Select Case ToolBar1.Buttons.IndexOf(e.Button)
            Case 0
                btnOK_Click()
            Case 1
                btnCancel_Click()
        End Select
    End Sub

    Private Sub btnOK_Click()

        Try
            If (bModified) Then
                Dim list As XmlNodeList = xmlDoc.GetElementsByTagName("item")
                For Each element As XmlElement In list
                    If (element.GetAttribute("barcode").CompareTo(barcodeTextBox.Text) = 0) Then
                        Dim node As XmlNode = element.FirstChild
                        ' Updates the quantity's text child in place, while the description uses
                        ' InnerText so it can still be set when it has no text child.
                        node.FirstChild.Value = numericUpDownQuant.Text
                        node = node.NextSibling
                        node.InnerText = descriptionTextBox.Text
                        Exit For
                    End If
                Next
            Else
                Dim elem As XmlElement = xmlDoc.CreateElement("item")
                elem.SetAttribute("barcode", barcodeTextBox.Text)
                Dim xmlQuant As XmlElement = xmlDoc.CreateElement("quantity")
                Dim quantNode As XmlText = xmlDoc.CreateTextNode(numericUpDownQuant.Text)
                xmlQuant.AppendChild(quantNode)
                elem.AppendChild(xmlQuant)
                Dim xmlDesc As XmlElement = xmlDoc.CreateElement("description")
                Dim textDescNode As XmlText = xmlDoc.CreateTextNode(descriptionTextBox.Text)
                xmlDesc.AppendChild(textDescNode)
                elem.AppendChild(xmlDesc)
                xmlDoc.DocumentElement.AppendChild(elem)
            End If
            ' The whole document is rewritten on each OK; if anything throws, the message is shown
            ' and DialogResult stays unset, so the form stays open.
            xmlDoc.Save("barcdata.xml")
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub btnCancel_Click()
        ' Closes without saving, leaving barcdata.xml as Load left it.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

#End Region

End Class
