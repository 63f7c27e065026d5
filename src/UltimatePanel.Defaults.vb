' Builds a table of string default values for every setting of the panel control and adds two
' helpers that resolve one setting for a panel. The helpers look first at a value held in a
' variable and fall back to GetPanelProperty with the panel's XmlNode. Defaults are stored only as
' text, including flags and numbers, so readers must parse them. The keys are grouped by prefix
' into panel, group and item settings, with nested prefixes for filter, transition and marquee
' options. Entries exist only after InitializeDefaultValues has run, so that call must come before
' any lookup in DefaultValue.
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Xml
Imports System.Xml.XPath


Partial Public Class UltimatePanel
    Inherits System.Web.UI.WebControls.WebControl
    Implements IPostBackEventHandler

#Region " Private Properties "

    ''' <summary>
    ''' Fills DefaultValue with one entry per setting name, each holding its fallback value as a
    ''' String. It adds every key once in a single pass, so calling it a second time on the same
    ''' collection would try to add the same keys again. The keys are plain strings that other
    ''' members must spell exactly, and changing or removing one breaks any lookup that uses the old
    ''' name.
    ''' </summary>
    Private Sub InitializeDefaultValues()
        ' Paths are stored as literal strings and are not checked here. An empty value, as for the
        ' image path and base URL below, simply means no default path is supplied.
        DefaultValue.Add("_panelScriptPath", "/BelleviaPanelBuilder/Scripts")
        DefaultValue.Add("_panelImagePath", "")
        DefaultValue.Add("_panelCssFile", "/BelleviaPanelBuilder/BelleviaPanelStyles.css")
        ' Flags are kept as the text "True" or "False" rather than Boolean values. Code that reads
        ' them has to compare the text, for example in the way GetBooleanPanelProperty lowercases
        ' a value and matches it against "true".
        DefaultValue.Add("_panelEmbedCssFile", "True")
        DefaultValue.Add("_panelBaseURL", "")
        DefaultValue.Add("_panelCurrentUser", "")
        DefaultValue.Add("_panelCurrentUserSessionVar", "")
        DefaultValue.Add("_panelHighlightPath", "False")
        ' This is the only entry whose value comes from a named constant rather than a literal.
        ' Its default therefore follows whatever MATCH_PATH_AND_QUERY holds.
        DefaultValue.Add("_panelPathFindingMethod", MATCH_PATH_AND_QUERY)
        DefaultValue.Add("_panelSelectedItemID", "")
        DefaultValue.Add("_panelDisableSelectedItem", "True")
        DefaultValue.Add("_panelTargetFrame", "")
        DefaultValue.Add("_panelAutoScrollHorizontal", "False")
        DefaultValue.Add("_panelAutoScrollVertical", "False")
        ' Timeouts, increments, widths and spacings are stored as digit strings such as "300" and
        ' "20". A reader must convert them to numbers before doing any arithmetic.
        DefaultValue.Add("_panelAutoScrollTimeout", "300")
        DefaultValue.Add("_panelSmoothTimeout", "2")
        DefaultValue.Add("_panelSmoothIncrement", "20")
        DefaultValue.Add("_panelMultiGroupOpen", "True")
        DefaultValue.Add("_panelGroupDrag", "False")
        DefaultValue.Add("_panelClientPersistence", "False")
        DefaultValue.Add("_panelAutoFillFrame", "False")
        DefaultValue.Add("_panelGroupSlip", "False")
        DefaultValue.Add("_panelGroupSlipTimeout", "2")
        DefaultValue.Add("_panelGroupSlipIncrement", "20")
        DefaultValue.Add("_panelShowHide", "False")
        DefaultValue.Add("_panelShowHideOnClick", "False")
        DefaultValue.Add("_panelShowHidePosition", "Left")
        DefaultValue.Add("_panelShowTimeout", "300")
        DefaultValue.Add("_panelHideTimeout", "300")
        DefaultValue.Add("_panelPanelSlip", "False")
        DefaultValue.Add("_panelPanelSlipTimeout", "2")
        DefaultValue.Add("_panelPanelSlipIncrement", "20")
        DefaultValue.Add("_panelPanelOverlay", "False")
        DefaultValue.Add("_panelShowHideItemCaption", "Panel")
        DefaultValue.Add("_panelShowHideItemImage", "")
        DefaultValue.Add("_panelShowHideItemImageOver", "")
        DefaultValue.Add("_panelShowHideItemCssClass", "BelleviaGroupHeader")
        DefaultValue.Add("_panelShowHideItemOverCssClass", "BelleviaGroupHeader")
        DefaultValue.Add("_panelShowHideItemVerticalAlign", "Middle")
        DefaultValue.Add("_panelPanelWidth", "100")
        DefaultValue.Add("_panelGroupHeight", "")
        DefaultValue.Add("_panelGroupSpacing", "10")
        ' Several entries hold the literal word "Default" instead of an empty string. That value
        ' is not empty, so a test for "" treats it as set, and any code that relies on it must
        ' compare against "Default" explicitly.
        DefaultValue.Add("_panelSubgroupInitiallyOpen", "Default")
        DefaultValue.Add("_panelSubgroupIndentLeft", "10")
        DefaultValue.Add("_panelSubgroupExpandOnItemClick", "Default")
        DefaultValue.Add("_panelPanelCssClass", "BelleviaPanel")
        DefaultValue.Add("_panelGroupHeaderCssClass", "BelleviaGroupHeader")
        DefaultValue.Add("_panelGroupHeaderOpenCssClass", "BelleviaGroupHeaderOpen")
        DefaultValue.Add("_panelGroupHeaderSelectCssClass", "BelleviaGroupHeaderSelect")
        DefaultValue.Add("_panelDisabledGroupHeaderCssClass", "BelleviaDisabledGroupHeader")
        DefaultValue.Add("_panelGroupHeaderWidth", "")
        DefaultValue.Add("_panelGroupHeaderHeight", "")
        DefaultValue.Add("_panelGroupHeaderLeftIcon", "")
        DefaultValue.Add("_panelGroupHeaderLeftIconOpen", "")
        DefaultValue.Add("_panelGroupHeaderLeftIconWidth", "")
        DefaultValue.Add("_panelGroupHeaderRightIcon", "")
        DefaultValue.Add("_panelGroupHeaderRightIconOpen", "")
        DefaultValue.Add("_panelGroupHeaderRightIconWidth", "")
        DefaultValue.Add("_panelDefaultGroupCssClass", "BelleviaGroup")
        DefaultValue.Add("_panelDefaultDisabledItemCssClass", "BelleviaDisabledItem")
        DefaultValue.Add("_panelDefaultItemCssClass", "BelleviaItem")
        DefaultValue.Add("_panelDefaultItemOverCssClass", "BelleviaItemOver")
        DefaultValue.Add("_panelDefaultItemSelectCssClass", "BelleviaItemSelect")
        DefaultValue.Add("_panelDefaultItemApplyCaptionOnly", "Default")
        DefaultValue.Add("_panelDefaultItemNowrap", "Default")
        DefaultValue.Add("_panelDefaultItemAlign", "Default")
        DefaultValue.Add("_panelDefaultItemOver", "Default")
        DefaultValue.Add("_panelDefaultItemWidth", "")
        DefaultValue.Add("_panelDefaultItemHeight", "")
        DefaultValue.Add("_panelDefaultLeftIcon", "")
        DefaultValue.Add("_panelDefaultLeftIconClosed", "")
        DefaultValue.Add("_panelDefaultLeftIconOpen", "")
        DefaultValue.Add("_panelDefaultLeftIconOver", "")
        DefaultValue.Add("_panelDefaultLeftIconSelect", "")
        DefaultValue.Add("_panelDefaultLeftIconWidth", "")
        DefaultValue.Add("_panelDefaultRightIcon", "")
        DefaultValue.Add("_panelDefaultRightIconClosed", "")
        DefaultValue.Add("_panelDefaultRightIconOpen", "")
        DefaultValue.Add("_panelDefaultRightIconOver", "")
        DefaultValue.Add("_panelDefaultRightIconSelect", "")
        DefaultValue.Add("_panelDefaultRightIconWidth", "")
        DefaultValue.Add("_panelDefaultAboveIcon", "")
        DefaultValue.Add("_panelDefaultAboveIconOver", "")
        DefaultValue.Add("_panelDefaultAboveIconSelect", "")
        DefaultValue.Add("_panelDefaultAboveIconHeight", "")
        DefaultValue.Add("_panelDefaultBelowIcon", "")
        DefaultValue.Add("_panelDefaultBelowIconOver", "")
        DefaultValue.Add("_panelDefaultBelowIconSelect", "")
        DefaultValue.Add("_panelDefaultBelowIconHeight", "")

        ' Keys starting with "_group" hold the per-group defaults. Many of them repeat a
        ' "_panelDefault..." key but are empty here, for example "_groupDefaultItemCssClass" is ""
        ' while "_panelDefaultItemCssClass" is "BelleviaItem". An empty group value is therefore
        ' the usual case, not a sign of an error.
        DefaultValue.Add("_groupDisplay", "InitiallyOpen")
        DefaultValue.Add("_groupFilter", "None")
        DefaultValue.Add("_groupTransition", "None")

        DefaultValue.Add("_groupMarquee", "False")
        DefaultValue.Add("_groupHtmlContent", "")
        DefaultValue.Add("_groupGroupHeight", "")
        DefaultValue.Add("_groupHideScrollBars", "False")
        DefaultValue.Add("_groupAdjustHeightOnItemClick", "False")

        DefaultValue.Add("_groupGroupCssClass", "")
        DefaultValue.Add("_groupDisabledItemCssClass", "")
        DefaultValue.Add("_groupDefaultItemCssClass", "")
        DefaultValue.Add("_groupDefaultItemOverCssClass", "")
        DefaultValue.Add("_groupDefaultItemSelectCssClass", "")
        DefaultValue.Add("_groupDefaultItemApplyCaptionOnly", "Default")
        DefaultValue.Add("_groupDefaultItemNowrap", "Default")
        DefaultValue.Add("_groupDefaultItemAlign", "Default")
        DefaultValue.Add("_groupDefaultItemOver", "Default")
        DefaultValue.Add("_groupDefaultItemWidth", "")
        DefaultValue.Add("_groupDefaultItemHeight", "")
        DefaultValue.Add("_groupDefaultLeftIcon", "")
        DefaultValue.Add("_groupDefaultLeftIconClosed", "")
        DefaultValue.Add("_groupDefaultLeftIconOpen", "")
        DefaultValue.Add("_groupDefaultLeftIconOver", "")
        DefaultValue.Add("_groupDefaultLeftIconSelect", "")
        DefaultValue.Add("_groupDefaultLeftIconWidth", "")
        DefaultValue.Add("_groupDefaultRightIcon", "")
        DefaultValue.Add("_groupDefaultRightIconClosed", "")
        DefaultValue.Add("_groupDefaultRightIconOpen", "")
        DefaultValue.Add("_groupDefaultRightIconOver", "")
        DefaultValue.Add("_groupDefaultRightIconSelect", "")
        DefaultValue.Add("_groupDefaultRightIconWidth", "")
        DefaultValue.Add("_groupDefaultAboveIcon", "")
        DefaultValue.Add("_groupDefaultAboveIconOver", "")
        DefaultValue.Add("_groupDefaultAboveIconSelect", "")
        DefaultValue.Add("_groupDefaultAboveIconHeight", "")
        DefaultValue.Add("_groupDefaultBelowIcon", "")
        DefaultValue.Add("_groupDefaultBelowIconOver", "")
        DefaultValue.Add("_groupDefaultBelowIconSelect", "")
        DefaultValue.Add("_groupDefaultBelowIconHeight", "")

        ' Each key joins a group setting, an option name and a parameter with underscores, such as
        ' "_groupFilter" plus "DropShadow" plus "OffsetX". A caller has to build that exact
        ' three-part name to find the parameter's default. Colours are stored as "#rrggbb" text.
        DefaultValue.Add("_groupFilter_Transparent_Opacity", "50")
        DefaultValue.Add("_groupFilter_Rotation_Rotation", "3")
        DefaultValue.Add("_groupFilter_DropShadow_Color", "#999999")
        DefaultValue.Add("_groupFilter_DropShadow_OffsetX", "5")
        DefaultValue.Add("_groupFilter_DropShadow_OffsetY", "5")
        DefaultValue.Add("_groupFilter_Gradient_GradientType", "0")
        DefaultValue.Add("_groupFilter_Gradient_StartColor", "#6699ff")
        DefaultValue.Add("_groupFilter_Gradient_EndColor", "#ccffcc")
        DefaultValue.Add("_groupFilter_Shadow_Direction", "135")
        DefaultValue.Add("_groupFilter_Shadow_Color", "#999999")
        DefaultValue.Add("_groupFilter_Shadow_Strength", "5")

        ' Fractional defaults such as "0.50" are text with a dot as decimal separator. Parsing
        ' them with a culture that uses a comma would give a different result or fail.
        DefaultValue.Add("_groupTransition_Fade_Overlap", "0.50")
        DefaultValue.Add("_groupTransition_GradientWipe_GradientSize", "0.50")
        DefaultValue.Add("_groupTransition_GradientWipe_WipeStyle", "0")
        DefaultValue.Add("_groupTransition_GradientWipe_Motion", "Forward")
        DefaultValue.Add("_groupTransition_Iris_IrisStyle", "Circle")
        DefaultValue.Add("_groupTransition_Iris_Motion", "Out")
        DefaultValue.Add("_groupTransition_Pixelate_MaxSquare", "5")
        DefaultValue.Add("_groupTransition_RandomDissolve_Duration", "0.50")
        DefaultValue.Add("_groupTransition_Wheel_Spokes", "2")

        ' Marquee parameters follow the same "_groupMarquee_" plus name pattern. Most are numeric
        ' strings, while Width, Height and CssClass default to empty.
        DefaultValue.Add("_groupMarquee_Behavior", "Scroll")
        DefaultValue.Add("_groupMarquee_Dir", "LTR")
        DefaultValue.Add("_groupMarquee_Direction", "Left")
        DefaultValue.Add("_groupMarquee_Loop", "-1")
        DefaultValue.Add("_groupMarquee_ScrollAmount", "6")
        DefaultValue.Add("_groupMarquee_ScrollAmountOver", "0")
        DefaultValue.Add("_groupMarquee_ScrollDelay", "85")
        DefaultValue.Add("_groupMarquee_Hspace", "0")
        DefaultValue.Add("_groupMarquee_Vspace", "0")
        DefaultValue.Add("_groupMarquee_Width", "")
        DefaultValue.Add("_groupMarquee_Height", "")
        DefaultValue.Add("_groupMarquee_CssClass", "")

        ' Keys starting with "_item" hold per-item defaults. Most are empty, and "_itemType"
        ' defaults to "Text".
        DefaultValue.Add("_itemID", "")
        DefaultValue.Add("_itemCaption", "")
        DefaultValue.Add("_itemType", "Text")
        DefaultValue.Add("_itemAllowedUsers", "")
        DefaultValue.Add("_itemServerControlID", "")
        DefaultValue.Add("_itemImage", "")
        DefaultValue.Add("_itemImageOpen", "")
        DefaultValue.Add("_itemImageOver", "")
        DefaultValue.Add("_itemImageSelect", "")
        DefaultValue.Add("_itemImageToolTip", "")
        DefaultValue.Add("_itemImageWidth", "")
        DefaultValue.Add("_itemImageHeight", "")
        DefaultValue.Add("_itemHotKey", "")
        DefaultValue.Add("_itemClientCall", "")
        DefaultValue.Add("_itemPostBackValue", "")
        DefaultValue.Add("_itemURL", "")
        DefaultValue.Add("_itemTarget", "")
        DefaultValue.Add("_itemSubgroupInitiallyOpen", "Default")
        DefaultValue.Add("_itemSubgroupIndentLeft", "")
        DefaultValue.Add("_itemSubgroupExpandOnItemClick", "Default")
        DefaultValue.Add("_itemItemCssClass", "")
        DefaultValue.Add("_itemItemOpenCssClass", "")
        DefaultValue.Add("_itemItemOverCssClass", "")
        DefaultValue.Add("_itemItemSelectCssClass", "")
        DefaultValue.Add("_itemItemApplyCaptionOnly", "Default")
        DefaultValue.Add("_itemItemNowrap", "Default")
        DefaultValue.Add("_itemItemAlign", "Default")
        DefaultValue.Add("_itemItemOver", "Default")
        DefaultValue.Add("_itemItemWidth", "")
        DefaultValue.Add("_itemItemHeight", "")
        DefaultValue.Add("_itemItemToolTip", "")
        DefaultValue.Add("_itemItemStatus", "")
        DefaultValue.Add("_itemLeftIcon", "")
        DefaultValue.Add("_itemLeftIconClosed", "")
        DefaultValue.Add("_itemLeftIconOpen", "")
        DefaultValue.Add("_itemLeftIconOver", "")
        DefaultValue.Add("_itemLeftIconSelect", "")
        DefaultValue.Add("_itemLeftIconWidth", "")
        DefaultValue.Add("_itemRightIcon", "")
        DefaultValue.Add("_itemRightIconClosed", "")
        DefaultValue.Add("_itemRightIconOpen", "")
        DefaultValue.Add("_itemRightIconOver", "")
        DefaultValue.Add("_itemRightIconSelect", "")
        DefaultValue.Add("_itemRightIconWidth", "")
        DefaultValue.Add("_itemAboveIcon", "")
        DefaultValue.Add("_itemAboveIconOver", "")
        DefaultValue.Add("_itemAboveIconSelect", "")
        DefaultValue.Add("_itemAboveIconHeight", "")
        DefaultValue.Add("_itemBelowIcon", "")
        DefaultValue.Add("_itemBelowIconOver", "")
        DefaultValue.Add("_itemBelowIconSelect", "")
        DefaultValue.Add("_itemBelowIconHeight", "")
        ' Items default to enabled and visible. These are the only "_item" flags whose default is
        ' "True", which means a missing explicit value leaves an item shown and usable.
        DefaultValue.Add("_itemEnabled", "True")
        DefaultValue.Add("_itemVisible", "True")
    End Sub

#End Region

#Region " Utility functions "

    ''' <summary>
    ''' Returns propertyVariable whenever it holds text. Otherwise it returns whatever
    ''' GetPanelProperty gives for propertyName and panelNode. The value is not trimmed or checked,
    ''' so the result may still be empty.
    ''' </summary>
    Private Function GetStringPanelProperty(ByVal propertyName As String, ByVal propertyVariable As String, ByVal panelNode As XmlNode) As String
        ' In Visual Basic a Nothing string compares equal to "". A variable that is Nothing or
        ' empty therefore counts as unset and takes the XML fallback, so an explicit empty value
        ' can never override the fallback.
        If propertyVariable = "" Then
            Return GetPanelProperty(propertyName, panelNode)
        Else
            Return propertyVariable
        End If
    End Function

    ''' <summary>
    ''' Resolves a setting the same way as GetStringPanelProperty and then reduces it to exactly
    ''' "true" or "". The result is still a String, not a Boolean, so callers test it for "true" or
    ''' for emptiness.
    ''' </summary>
    Private Function GetBooleanPanelProperty(ByVal propertyName As String, ByVal propertyVariable As String, ByVal panelNode As XmlNode) As String
        Dim propertyValue As String
        ' An empty or Nothing variable falls back to GetPanelProperty, just as in the string
        ' helper. Any non-empty text, even "no", is used as it stands and skips the XML node.
        If propertyVariable = "" Then
            propertyValue = GetPanelProperty(propertyName, panelNode)
        Else
            propertyValue = propertyVariable
        End If
        ' The emptiness test comes first, and because AndAlso short-circuits, ToLower never runs
        ' when the value is "" or Nothing. Visual Basic treats Nothing as equal to "", so a
        ' Nothing result from GetPanelProperty safely ends up in the Else branch. The match is
        ' case-insensitive, so "True" and "TRUE" both become "true".
        If propertyValue <> "" AndAlso propertyValue.ToLower = "true" Then
            propertyValue = "true"
        Else
            ' Every other value maps to "", including "False", "1", "yes" and "Default". For
            ' example, "False" gives "" and " true" with a leading space also gives "", because
            ' the text is not trimmed.
            propertyValue = ""
        End If
        Return propertyValue
    End Function

#End Region

End Class
