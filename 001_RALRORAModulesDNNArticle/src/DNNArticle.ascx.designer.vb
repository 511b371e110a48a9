Option Strict On
Option Explicit On

Partial Public Class DNNArticle

    '''<summary>
    '''panel1 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents panel1 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''cmdRSS 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents cmdRSS As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''lbCategory 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbCategory As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''cboCategory 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents cboCategory As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cmdNewContent 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents cmdNewContent As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''MyArticleList 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents MyArticleList As Global.RALRORA.Modules.DNNArticle.ctlArticleListBase

    '''<summary>
    '''lbNoCategory 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents lbNoCategory As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''cmdUnApproved 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents cmdUnApproved As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdMyArticles 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents cmdMyArticles As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdCommentManagement 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents cmdCommentManagement As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdTemplateEditor 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents cmdTemplateEditor As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdMyComments 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents cmdMyComments As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdCommentsofMyArticle 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents cmdCommentsofMyArticle As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''panelContent 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents panelContent As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''cmdCategoryList 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents cmdCategoryList As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdArticleList 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents cmdArticleList As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdTagList 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents cmdTagList As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdExtraFields 控件。
    '''</summary>
    '''<remarks>
    '''自动生成的字段。
    '''若要进行修改，请将字段声明从设计器文件移到代码隐藏文件。
    '''</remarks>
    Protected WithEvents cmdExtraFields As Global.System.Web.UI.WebControls.LinkButton
End Class
