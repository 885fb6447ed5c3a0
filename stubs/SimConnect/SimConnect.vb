' placeholder
Namespace LockheedMartin.Prepar3D.SimConnect
End Namespace
