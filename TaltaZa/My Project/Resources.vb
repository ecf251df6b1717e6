Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The toolbar images the forms use (*_DK: dark-theme icons). The images themselves are not
    ''' part of the source: each name gives a blank 16 x 16 placeholder.
    ''' </summary>
    Friend Module Resources

        ''' <summary>
        ''' Creates a new 16 by 16 bitmap on every call, using the default 32-bit ARGB pixel format
        ''' with zeroed pixels. Because of this, each property below holds its own instance rather
        ''' than sharing one image, and drawing on one icon leaves every other icon unchanged.
        ''' </summary>
        Private Function Blank() As System.Drawing.Bitmap
            Return New System.Drawing.Bitmap(16, 16)
        End Function

        ''' <summary>
        ''' Each ReadOnly auto-property gets its value once, from its initializer, during the
        ''' module's shared initialization. So all 67 bitmaps from here to the end are built
        ''' together before any one of them is first read. Every later read returns that same
        ''' object, so a caller must not dispose an icon it got here. Otherwise the property keeps a
        ''' disposed bitmap for the rest of the run.
        ''' </summary>
        Friend ReadOnly Property ACCEPT_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property ADD_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property ARROWLT_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property BROWSER_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property CADDWG_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property CAD_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property CANCEL_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property CHECK0_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property CHECK1_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property CHECK2_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property COG_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property COLADDLFT_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property COLADDRGT_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property COLDELLFT_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property COLDELRGT_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property COLORDIA_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property COPY_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property DATA_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property DELETE_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property DOWNLOAD_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property ETCETERA_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property EXCEL_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property EXPORT_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property FILTER_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property FOLADD_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property FOLOPEN_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property FORM_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property GLOBE_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property GRID_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property GROUP_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property HELP_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property IMPORT_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property INFO_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property INSTEXT_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property KMLFILE_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property LIMITS_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property LINK_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property MARK_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property MERGE_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property NEW_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property NUMBER_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property OPEN_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property PICKOBJ_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property PICKPNT_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property PLUS_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property POINT_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property POWER_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property PRINT_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property PROP_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property RECTDASH_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property RENAME_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property ROWADDBOT_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property ROWADDTOP_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property ROWDELBOT_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property ROWDELMID_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property ROWDELTOP_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property ROWINSMID_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property SAVE_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property SELECT_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property SORTASC_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property SORTDES_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property TAG_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property UPDATE_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property WORD_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property ZOOMEXT_DK As System.Drawing.Bitmap = Blank()
        Friend ReadOnly Property ZOOMOBJ_DK As System.Drawing.Bitmap = Blank()
        ''' <summary>
        ''' A new icon added after this line follows the same pattern as all the others. Declaring
        ''' it ReadOnly with a Blank() initializer makes it get a private instance, created with the
        ''' rest.
        ''' </summary>
        Friend ReadOnly Property ZOOMRES_DK As System.Drawing.Bitmap = Blank()

    End Module

End Namespace
