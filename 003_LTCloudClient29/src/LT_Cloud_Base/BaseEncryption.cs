// BaseEncryption is the class 027 (IXRARIX.BaseDesigner) holds as BaseEncrytion: one copy, used under this name.
global using BaseEncryption = IXRARIX.BaseDesigner.BaseEncrytion;
