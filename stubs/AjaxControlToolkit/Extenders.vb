' Stand-in for the AjaxControlToolkit (not served by NuGet): the two extenders the Terms and
' Conditions page uses, with only the properties its markup sets, each emitting a small client
' script that does the extender's job in the browser.

Namespace AjaxControlToolkit

    ''' <summary>
    ''' Ticking the target check box unticks every other check box extended with the same Key.
    ''' </summary>
    Public Class MutuallyExclusiveCheckBoxExtender
        Inherits Control

        Public Property TargetControlID As String
        Public Property Key As String

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            Dim target As Control = NamingContainer.FindControl(TargetControlID)
            Dim script As String = String.Format(
                "(function(k,id){{var g=window.mecbe=window.mecbe||{{}};g[k]=g[k]||[];if(g[k].indexOf(id)<0)g[k].push(id);" &
                "document.getElementById(id).onclick=function(){{if(this.checked)g[k].forEach(function(o){{if(o!=id)document.getElementById(o).checked=false;}});}};}})('{0}','{1}');",
                Key, target.ClientID)
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), ClientID, script, True)
        End Sub
    End Class

    ''' <summary>
    ''' Collapses and expands the target panel when its expand or collapse control is clicked.
    ''' </summary>
    Public Class CollapsiblePanelExtender
        Inherits Control

        Public Property TargetControlID As String
        Public Property ExpandControlID As String
        Public Property CollapseControlID As String
        Public Property Collapsed As Boolean

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            Dim script As String = String.Format(
                "(function(p,x,c){{if({3})p.style.display='none';" &
                "x.onclick=function(){{p.style.display=(x==c&&p.style.display!='none')?'none':'';}};" &
                "if(c!=x)c.onclick=function(){{p.style.display='none';}};}})(document.getElementById('{0}'),document.getElementById('{1}'),document.getElementById('{2}'));",
                NamingContainer.FindControl(TargetControlID).ClientID, NamingContainer.FindControl(ExpandControlID).ClientID,
                NamingContainer.FindControl(CollapseControlID).ClientID, Collapsed.ToString().ToLower())
            ScriptManager.RegisterStartupScript(Me, Me.GetType(), ClientID, script, True)
        End Sub
    End Class

End Namespace
