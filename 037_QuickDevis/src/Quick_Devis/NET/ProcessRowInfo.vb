' Three Boolean flags, Process, Cancel and Skip, held together for one row.
Namespace Quick_Devis.NET
Friend Class ProcessRowInfo
	Public Process As Boolean
	Public Cancel As Boolean
	Public Skip As Boolean
End Class
End Namespace
