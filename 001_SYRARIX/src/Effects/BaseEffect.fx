; Template of the light effects that Compile (MakeEffect) writes: it replaces Display Name, Type, Face,
; Color Start/End, X/Y Scale, Texture and uv1/uv2 for each light color and size.
[Library Effect]
Lifetime=5
Version=2.0
Display Name=BaseEffect
Radius=-1
Priority=0

[Properties]
Latitude=0.0
Longitude=0.0
Altitude=0.0
Pitch=0.0
Bank=0.0
Heading=0.0

[Emitter.0]
Lifetime=5.00, 5.00
Delay=0
Bounce=0.0
Rate=1.00, 1.00
Position=0.00, 0.00, 0.00
Drag=0.0, 0.0
Velocity X=0.00, 0.00
Velocity Y=0.00, 0.00
Velocity Z=0.00, 0.00

[Particle.0]
Type=19
Lifetime=5.00, 5.00
Texture=fx_2.bmp
Color Start=255, 255, 255, 255
Color End=255, 255, 255, 255
X Scale=1.00, 1.00
Y Scale=1.00, 1.00
Face=1, 1, 1
uv1=0.0, 0.0
uv2=0.5, 0.5
Blend Mode=1
