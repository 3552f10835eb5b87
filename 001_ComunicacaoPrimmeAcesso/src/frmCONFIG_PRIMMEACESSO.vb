' Declares the controls and state of a Windows Forms dialog for configuring an access device,
' split into tab pages for communication, general settings, biometrics, peripherals, index and
' daylight saving time. Each control is a Friend WithEvents field, so methods of this class that
' use a Handles clause on a field are attached to whatever instance that field holds. Because the
' class is Partial, these declarations combine with the class's other parts, which share the three
' private fields at the end. The imported namespaces apply to this file only.
Imports System.Net.Sockets
Imports System.Net.NetworkInformation
Imports Suprema

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmCONFIG_PRIMMEACESSO
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Reassigning any WithEvents field detaches Handles-bound methods from the old control and
    ''' attaches them to the new one; setting a field to Nothing leaves those methods with no event
    ''' source.
    ''' </summary>
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' btnCANCELAR and btnCONCLUIR use a custom button type rather than the standard Button, so
    ''' their events and properties come from that library type.
    ''' </summary>
    Friend WithEvents btnCANCELAR As Galnelia.ControlsNet.secBOTAO
    Friend WithEvents btnCONCLUIR As Galnelia.ControlsNet.secBOTAO
    ''' <summary>
    ''' tcCONFIGS is the outer tab control. Its pages are tabCOMUNICACAO, tabGERAL, tabBIOMETRIA,
    ''' tabPERIFERICOS, tabINDICE and tabVERAO, and each control declared after a page belongs to
    ''' that page by naming.
    ''' </summary>
    Friend WithEvents tcCONFIGS As System.Windows.Forms.TabControl
    Friend WithEvents tabCOMUNICACAO As System.Windows.Forms.TabPage
    Friend WithEvents txtDNS As Galnelia.ControlsNet.secTEXT
    Friend WithEvents txtGATEWAY As Galnelia.ControlsNet.secTEXT
    Friend WithEvents txtMASCARA As Galnelia.ControlsNet.secTEXT
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtPORTA As Galnelia.ControlsNet.secTEXT
    ''' <summary>
    ''' btnENVIAR and btnRECEBER sit with the communication fields and use the flat variant of the
    ''' custom button.
    ''' </summary>
    Friend WithEvents btnENVIAR As Galnelia.ControlsNet.secFLATBOTAO
    Friend WithEvents btnRECEBER As Galnelia.ControlsNet.secFLATBOTAO
    Friend WithEvents tabGERAL As System.Windows.Forms.TabPage
    ''' <summary>
    ''' NumericUpDown.Value is a Decimal held between Minimum and Maximum, so code reading the
    ''' volume needs a conversion to get an integer.
    ''' </summary>
    Friend WithEvents nudVOLUME As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtMSG_DISPLAY As Galnelia.ControlsNet.secTEXT
    Friend WithEvents chkGER_INTELIGENTE As System.Windows.Forms.CheckBox
    Friend WithEvents cboLAYOUT_TECLADO As Galnelia.ControlsNet.secCOMBOBOX
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtVERSAO_FIRMWARE As Galnelia.ControlsNet.secTEXT
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents txtMAC As Galnelia.ControlsNet.secTEXT
    Friend WithEvents chkCONEXAO_SEGURA As System.Windows.Forms.CheckBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents txtIP_CONEXAO_SEGURA As Galnelia.ControlsNet.secTEXT
    Friend WithEvents tabBIOMETRIA As System.Windows.Forms.TabPage
    ''' <summary>
    ''' Each TrackBar returns an Integer Value bounded by its Minimum and Maximum. The lbl controls
    ''' with matching suffixes, such as lblBIO_SENSIBILIDADE, are set apart by name for showing the
    ''' current value next to each bar.
    ''' </summary>
    Friend WithEvents trkBIO_SENSIBILIDADE As System.Windows.Forms.TrackBar
    Friend WithEvents lblBIO_SENSIBILIDADE As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents lblBIO_MIN_QUALIDADE As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents trkBIO_MIN_QUALIDADE As System.Windows.Forms.TrackBar
    Friend WithEvents lblBIO_QUALIDADE As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents trkBIO_QUALIDADE As System.Windows.Forms.TrackBar
    Friend WithEvents lblBIO_SEGURANCA As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents trkBIO_SEGURANCA As System.Windows.Forms.TrackBar
    ''' <summary>
    ''' chkBIO_1N and chkBIO_AUTO_ON are independent check boxes. btnBIO_PADRAO is placed with them
    ''' on the biometrics page.
    ''' </summary>
    Friend WithEvents chkBIO_1N As System.Windows.Forms.CheckBox
    Friend WithEvents chkBIO_AUTO_ON As System.Windows.Forms.CheckBox
    Friend WithEvents btnBIO_PADRAO As Galnelia.ControlsNet.secBOTAO
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    ''' <summary>
    ''' Radio buttons with the same parent container clear each other when one is checked, so
    ''' radBIO_INTERNO and radBIO_EXTERNO share a parent to act as a single either-or choice.
    ''' </summary>
    Friend WithEvents radBIO_INTERNO As System.Windows.Forms.RadioButton
    Friend WithEvents radBIO_EXTERNO As System.Windows.Forms.RadioButton
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents tabPERIFERICOS As System.Windows.Forms.TabPage
    Friend WithEvents Label56 As System.Windows.Forms.Label
    Friend WithEvents cboMEN_SAI_L1 As Galnelia.ControlsNet.secCOMBOBOX
    Friend WithEvents Label57 As System.Windows.Forms.Label
    Friend WithEvents PictureBox19 As System.Windows.Forms.PictureBox
    Friend WithEvents Label58 As System.Windows.Forms.Label
    Friend WithEvents tabINDICE As System.Windows.Forms.TabPage
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents txtULTIMOINDICE As Galnelia.ControlsNet.secTEXT
    Friend WithEvents chkDESATIVAR_ICMP As System.Windows.Forms.CheckBox
    Friend WithEvents lblTIMEOUTON As System.Windows.Forms.Label
    Friend WithEvents tabVERAO As System.Windows.Forms.TabPage
    Friend WithEvents chkHORARIO_VERAO As System.Windows.Forms.CheckBox
    Friend WithEvents Label59 As System.Windows.Forms.Label
    Friend WithEvents btnVERAO_FIM As Galnelia.ControlsNet.secFLATBOTAO
    ''' <summary>
    ''' mskVERAO_INI and mskVERAO_FIM use a masked text type, each with its own flat button beside
    ''' it on the daylight saving page.
    ''' </summary>
    Friend WithEvents mskVERAO_FIM As Galnelia.ControlsNet.secMASKED
    Friend WithEvents Label60 As System.Windows.Forms.Label
    Friend WithEvents btnVERAO_INI As Galnelia.ControlsNet.secFLATBOTAO
    Friend WithEvents mskVERAO_INI As Galnelia.ControlsNet.secMASKED
    Friend WithEvents Label61 As System.Windows.Forms.Label
    Friend WithEvents lblVERSAO As System.Windows.Forms.Label
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents chkENVIO_USB As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' tbcSENSORES is a second tab control with four pages. Each page pairs one combo box with one
    ''' CheckedListBox, numbered 1 to 4 to match the page.
    ''' </summary>
    Friend WithEvents tbcSENSORES As System.Windows.Forms.TabControl
    Friend WithEvents tbpSENSOR1 As System.Windows.Forms.TabPage
    Friend WithEvents cboSENSOR1 As Galnelia.ControlsNet.secCOMBOBOX
    ''' <summary>
    ''' A CheckedListBox keeps the checked state of each item apart from its selection, so code must
    ''' read CheckedItems or GetItemChecked and not SelectedItem.
    ''' </summary>
    Friend WithEvents clstSENSOR1 As System.Windows.Forms.CheckedListBox
    Friend WithEvents tbpSENSOR2 As System.Windows.Forms.TabPage
    Friend WithEvents cboSENSOR2 As Galnelia.ControlsNet.secCOMBOBOX
    Friend WithEvents clstSENSOR2 As System.Windows.Forms.CheckedListBox
    Friend WithEvents tbpSENSOR3 As System.Windows.Forms.TabPage
    Friend WithEvents cboSENSOR3 As Galnelia.ControlsNet.secCOMBOBOX
    Friend WithEvents clstSENSOR3 As System.Windows.Forms.CheckedListBox
    Friend WithEvents tbpSENSOR4 As System.Windows.Forms.TabPage
    Friend WithEvents cboSENSOR4 As Galnelia.ControlsNet.secCOMBOBOX
    Friend WithEvents clstSENSOR4 As System.Windows.Forms.CheckedListBox
    Friend WithEvents cboSENTIDO5 As Galnelia.ControlsNet.secCOMBOBOX
    Friend WithEvents cboSENTIDO_LEITOR_EXTERNO As Galnelia.ControlsNet.secCOMBOBOX
    Friend WithEvents cboTIPO_LEITORA5 As Galnelia.ControlsNet.secCOMBOBOX
    Friend WithEvents Label65 As System.Windows.Forms.Label
    Friend WithEvents cboLEITOR_EXTERNO As Galnelia.ControlsNet.secCOMBOBOX
    Friend WithEvents lblLEITORA_4 As System.Windows.Forms.Label
    Friend WithEvents cboMODELO As Galnelia.ControlsNet.secCOMBOBOX
    Friend WithEvents Label62 As System.Windows.Forms.Label

    ''' <summary>
    ''' As a field, this starts at the default value of its type until a member of the class assigns
    ''' it.
    ''' </summary>
    Private configuracaoEquipamento As HenryPrimmeAcesso.sDadosConfigs
    ''' <summary>
    ''' A Boolean field starts as False, so its value stays False until some code of the class sets
    ''' it.
    ''' </summary>
    Private alterou_dados As Boolean
    ''' <summary>
    ''' A DataTable reference starts as Nothing and must be given an instance before any column or
    ''' row is touched.
    ''' </summary>
    Private dtStatus As DataTable
End Class
