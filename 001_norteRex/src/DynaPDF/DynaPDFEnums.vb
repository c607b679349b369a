Namespace DynaPDF

    ''' <summary>
    ''' Sequential codes 0 to 5, not bit flags like TCheckOptions; adAnnotation is the zero value an
    ''' unset variable of this type holds.
    ''' </summary>
    Friend Enum TAFDestObject
        adAnnotation = 0
        adCatalog = 1
        adField = 2
        adImage = 3
        adPage = 4
        adTemplate = 5
    End Enum

    ''' <summary>
    ''' Passed to AssociateEmbFile as the relation between the embedded invoice file and the
    ''' document catalog.
    ''' </summary>
    Friend Enum TAFRelationship
        ''' <summary>
        ''' As the zero value, this is what an uninitialized TAFRelationship variable or field
        ''' holds.
        ''' </summary>
        arAssociated = 0
        arData = 1
        arSource = 2
        arSupplement = 3
        arAlternative = 4
        arFormData = 5
    End Enum

    ''' <summary>
    ''' Bit flags combined with Or. coDefault_PDFA_3 and coDefault_PDFA_4 equal coDefault_PDFA_2
    ''' minus coDeleteEmbeddedFiles (5304319 − 128 = 5304191), so embedded files are kept.
    ''' </summary>
    Friend Enum TCheckOptions
        ''' <summary>
        ''' The sixteen flags coEmbedSubsets through coDeleteAppEvents (65535) plus
        ''' coDeleteHalftones: 65535 + 1048576 = 1114111.
        ''' </summary>
        coDefault = 1114111
        coEmbedSubsets = 1
        coDeleteTransferFuncs = 2
        coDeleteMultiMediaContents = 4
        coDeleteActionsAndScripts = 8
        coDeleteInvRenderingIntent = 16
        coFlattenFormFields = 32
        coReplaceV4ICCProfiles = 64
        coDeleteEmbeddedFiles = 128
        coDeleteOPIComments = 256
        coDeleteSignatures = 512
        coDeletePostscript = 1024
        coDeleteAlternateImages = 2048
        coReComprJPEG2000Images = 4096
        coResolveOverprint = 8192
        coMakeLayerVisible = 16384
        coDeleteAppEvents = 32768
        coReplCCITTFaxWithFlate = 65536
        coApplyExportState = 131072
        coApplyPrintState = 262144
        coDeleteReplies = 524288
        coDeleteHalftones = 1048576
        coFlattenLayers = 2097152
        coDeletePresentation = 4194304
        coCheckImages = 8388608
        coDeleteDamagedImages = 16777216
        coRepairDamagedImages = 33554432
        coNoFontEmbedding = 268435456
        coFlushPages = 536870912
        coAllowDeviceSpaces = 1073741824
        ''' <summary>
        ''' In an Integer enum this literal is the sign bit, so the value is negative (-2147483648),
        ''' yet Or still sets only that bit.
        ''' </summary>
        coResetAnnotAppearance = &H80000000
        ''' <summary>
        ''' coNoFontEmbedding plus coAllowDeviceSpaces: 268435456 + 1073741824 = 1342177280.
        ''' </summary>
        coDefault_Normalize = 1342177280
        ''' <summary>
        ''' coDefault plus coFlattenLayers: 1114111 + 2097152 = 3211263.
        ''' </summary>
        coDefault_PDFA_1 = 3211263
        ''' <summary>
        ''' coDefault without coReComprJPEG2000Images, plus coDeletePresentation: 1114111 − 4096 +
        ''' 4194304 = 5304319.
        ''' </summary>
        coDefault_PDFA_2 = 5304319
        coDefault_PDFA_3 = 5304191
        coDefault_PDFA_4 = 5304191
    End Enum

End Namespace
