Imports ObnorelPhone

Partial Class editor_licensing_licenseKey
    Inherits CMSEditors
End Class
