''' <summary>
''' Declares the records exchanged with the caller: FCMeta bundles an ItemSending flag with an input
''' section, a shared settings section and an output section. The input section holds dialog, filter
''' and NagScreen options, the common section holds target roots, subfolders and naming choices, and
''' the output section holds paths, save or cancel flags and logs. EmptyFCMeta clears part of an
''' FCMeta so that one instance can be reused between calls.
''' </summary>
Public Class mcInterface
	Private Loaded As Boolean = True
	Private Logged As Boolean
	Public Structure FCMeta
		Dim ItemSending As Boolean
		Dim FCInput As FCMetaInput
		Dim FCCommon As FCMetaCommon
		Dim FCOutput As FCMetaOutput
	End Structure
	Public Structure FCMetaInput
		Dim UseSS As Boolean
		Dim UseEasy As Boolean
		Dim UseSmart As Boolean
		Dim UseFSDlg As Boolean
		Dim ShowReFw As Boolean
		Dim ShowAtt As Boolean
		Dim OneMail As Boolean
		Dim FormTitl As String
		Dim OwnrHandle As Integer
		Dim FilFltr As String
		Dim FilFltrDesc As String
		Dim Nag As NagScreen
		Dim TDelText As String
		Dim TDelSubdir As Boolean
		Dim TDelMinLen As Short
	End Structure
	Public Structure FCMetaCommon
		Dim UseCorr As Boolean
		Dim UseKlPr As Boolean
		Dim UseFavs As Boolean
		Dim UseFldr As Boolean
		Dim UsePrev As Boolean
		Dim SaveInOL As Integer		   'now always MailFormat in OL 2016
		Dim SaveAtt As Integer
		Dim PrintMail As Boolean
		Dim SaveMail As Integer
		Dim SaveParent As Integer
		Dim SaveInOLParent As Integer   'parent object in OL format
		Dim SaveAttParent As Integer
		Dim AttFolders As Boolean
		Dim AttMailPath As String
		Dim AttParentPath As String
		Dim NamesChange As Boolean
		Dim NameMailChange As Boolean
		Dim NameMailNew As String		'final main file/folder name
		Dim NameParentChange As Boolean
		Dim NameParentNew As String
		Dim PrintParent As Boolean
		Dim IsDemo As Boolean
		Dim IsEasy As Boolean
		Dim RootCorr As String
		Dim RootKlPr As String
		Dim RootFldr As String
		Dim RootPrev As String
		Dim MidDirKl As String
		Dim MidDirCr As String
		Dim MapCorr As String
		Dim MapKlPr As String
		Dim MapFldr As String
		Dim SubCorr As String
		Dim SubKlPr As String
		Dim Sub2Corr As String
		Dim Sub2KlPr As String
		Dim OndwMail As String  'cannot access from OL, so set in Class and pass back
		Dim OndwParent As String    'ditto for recip / subj of parent
		Dim TitelMail As String
		Dim FavDir As String    'selected favorite directory
		Dim FavDefault As String
		Dim InitRadio As Short
		Dim DBRef As String
	End Structure
	Public Structure FCMetaOutput
		Dim Path As String
		Dim FileName As String
		Dim SourcePath As String
		Dim DestinationPath As String
		Dim Save As Boolean
		Dim SaveParent As Boolean
		Dim DontSave As Boolean
		Dim Cancel As Boolean
		Dim Logs As String
	End Structure
	''' <summary>
	''' Reached only through FCMetaInput.Nag, so its fields are carried along with the rest of the
	''' input section.
	''' </summary>
	Public Structure NagScreen
		Dim Show As Boolean
		Dim Line1 As String
		Dim Line2 As String
		Dim RegisterLbl As Boolean
	End Structure
	''' <summary>
	''' ByRef is required because FCMeta is a structure; passed ByVal, only a copy would be reset.
	''' Only the listed fields are cleared, so others, such as FormTitl, NameMailNew, FavDir or
	''' FCOutput.Path, keep the values from the previous use.
	''' </summary>
	Public Sub EmptyFCMeta(ByRef Meta As FCMeta)
		With Meta.FCInput
			.ShowReFw = False
			.OneMail = False
		End With
		With Meta.FCCommon
			.MapCorr = ""
			.MapFldr = ""
			.MapKlPr = ""
			.RootCorr = ""
			.RootKlPr = ""
			.SaveInOL = 0
			.PrintMail = False
			.SaveInOLParent = 0
			.PrintParent = False
			.SaveParent = 0
			.SubCorr = ""
			.OndwMail = ""
			.OndwParent = ""
			.SubKlPr = ""
			.UseCorr = False
			.UseFldr = False
			.UseKlPr = False
		End With
		' Clearing these flags keeps a Cancel or Save result from an earlier item from being read
		' as the result for the next one.
		With Meta.FCOutput
			.Cancel = False
			.DontSave = False
			.Save = False
		End With
	End Sub
End Class
