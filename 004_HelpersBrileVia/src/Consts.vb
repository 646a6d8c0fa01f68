''' <summary>
''' URLs and filters the pages share. The URLs are relative to a page two folders below the site
''' root (~/editor/phone_params/); a page one folder down replaces "../../" by "../".
''' </summary>
Namespace Consts

    ''' <summary>
    ''' The nested classes only group constants, so callers write paths such as
    ''' URLs.Images.Icons.x16.info; none of them holds state.
    ''' </summary>
    Public Class URLs

        Public Class CSS
            ''' <summary>
            ''' Both Kendo stylesheets are the minified files; the common one and the silver theme
            ''' are listed separately.
            ''' </summary>
            Public Const kendoCommon As String = "../../styles/kendo.common.min.css"
            Public Const kendoSilver As String = "../../styles/kendo.silver.min.css"
        End Class

        ''' <summary>Icons are named ico{size}_{name}.png; a name ending in "_" is the greyed (disabled) one.</summary>
        Public Class Images
            ''' <summary>
            ''' Every icon path below is joined to this constant, so a page at another depth, or a
            ''' moved images folder, needs only this value changed; being Const, the joins are fixed
            ''' at compile time.
            ''' </summary>
            Public Const FolderPath As String = "../../images/"

            Public Class Icons
                Public Class x16
                    ''' <summary>
                    ''' Pairs such as accounts and accounts_ follow the greyed naming rule. brand_
                    ''' has no plain form in this set, and brandX is a separate image rather than a
                    ''' greyed one.
                    ''' </summary>
                    Public Const accounts As String = FolderPath & "ico16_accounts.png"
                    Public Const accounts_ As String = FolderPath & "ico16_accounts_.png"
                    Public Const brand_ As String = FolderPath & "ico16_brand_.png"
                    Public Const brandX As String = FolderPath & "ico16_brandX.png"
                    Public Const contacts As String = FolderPath & "ico16_contacts.png"
                    Public Const contacts_ As String = FolderPath & "ico16_contacts_.png"
                    Public Const copy As String = FolderPath & "ico16_copy.png"
                    Public Const download As String = FolderPath & "ico16_download.png"
                    Public Const duplicate As String = FolderPath & "ico16_duplicate.png"
                    Public Const folder As String = FolderPath & "ico16_folder.png"
                    Public Const folder_ As String = FolderPath & "ico16_folder_.png"
                    Public Const info As String = FolderPath & "ico16_info.png"
                    Public Const link As String = FolderPath & "ico16_link.png"
                    Public Const logs As String = FolderPath & "ico16_logs.png"
                    Public Const logs_ As String = FolderPath & "ico16_logs_.png"
                    Public Const params As String = FolderPath & "ico16_params.png"
                    Public Const params_ As String = FolderPath & "ico16_params_.png"
                    Public Const paramsEditor As String = FolderPath & "ico16_paramsEditor.png"
                    Public Const paramsEditor_ As String = FolderPath & "ico16_paramsEditor_.png"
                    Public Const restore As String = FolderPath & "ico16_restore.png"
                    Public Const sendMessage As String = FolderPath & "ico16_sendMessage.png"
                    Public Const setup As String = FolderPath & "ico16_setup.png"
                    Public Const setup_ As String = FolderPath & "ico16_setup_.png"
                    Public Const stats As String = FolderPath & "ico16_stats.png"
                    Public Const stats_ As String = FolderPath & "ico16_stats_.png"
                End Class

                ''' <summary>
                ''' The 32-pixel set holds just these two icons and has no greyed forms.
                ''' </summary>
                Public Class x32
                    Public Const duplicate As String = FolderPath & "ico32_duplicate.png"
                    Public Const generate As String = FolderPath & "ico32_generate.png"
                End Class

                ''' <summary>
                ''' At 48 pixels only gpo and link have greyed forms, while software and zip have
                ''' none.
                ''' </summary>
                Public Class x48
                    Public Const gpo As String = FolderPath & "ico48_gpo.png"
                    Public Const gpo_ As String = FolderPath & "ico48_gpo_.png"
                    Public Const link As String = FolderPath & "ico48_link.png"
                    Public Const link_ As String = FolderPath & "ico48_link_.png"
                    Public Const software As String = FolderPath & "ico48_software.png"
                    Public Const zip As String = FolderPath & "ico48_zip.png"
                End Class
            End Class
        End Class

    End Class

    ''' <summary>
    ''' Filter groups enums that choose which field a list page filters on.
    ''' </summary>
    Public Class Filter
        ''' <summary>The accounts field (column) that an A-Z index filters on.</summary>
        Public Enum Accounts
            ''' <summary>
            ''' As the only member, with the value 0, description is also the enum's default, so an
            ''' Accounts value that was never set filters on description.
            ''' </summary>
            description = 0
        End Enum
    End Class

End Namespace
