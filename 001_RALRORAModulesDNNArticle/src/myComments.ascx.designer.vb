Partial Public Class myArticleComments

	'''<summary>
	'''myComment control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents myComment As CommentManagement

End Class

Partial Public Class myComments

	'''<summary>
	'''myComment control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents myComment As CommentManagement

End Class
