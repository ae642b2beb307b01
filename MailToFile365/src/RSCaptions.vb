''' <summary>
''' Caption numbers for the one-argument LAN().ResString calls of the button specifications in
''' MenuBarMgr (which also give the ribbon its labels and tips). They are numbers of their own,
''' from 300 on, past the captions the other code reads; the resources hold str&lt;lang&gt;0300 on.
''' </summary>
Public Enum RSCaptions As Short
    RC_LegacyButtonCap = 300
    RC_LegacyButtonTT = 301
    RC_ManyMoreCap = 302
    RC_ManyMoreTT = 303
    RC_MailToStyleTT = 304
    RC_M2FTT01 = 305
    RC_OpenBestandCap = 306
    RC_OpenBestandTT = 307
    RC_OpenBestandMainbarCap = 308
    RC_HandleidingCap = 309
    RC_HandleidingTT = 310
    RC_OptiemenuCap = 311
    RC_OptiemenuTT = 312
    RC_EBTT01 = 313
    RC_Tableviews = 314
    RC_Maintable = 315
    RC_M2FMaintenance = 316
    RC_MDTBackupCap = 317
    RC_MDTBackupTT = 318
    RC_AASTT01 = 319
End Enum

''' <summary>
''' Numbers of common strings for a one-argument LAN().ResString: the Common type offset (5000)
''' plus the string's number, so that the caption lookup lands on the common string.
''' </summary>
Public Enum Langid_Common As Short
    RS_String_Undefined = ILang.ResStringType.RSCommon + 1
End Enum
