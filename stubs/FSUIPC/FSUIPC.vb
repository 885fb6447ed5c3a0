Namespace FSUIPC
End Namespace
