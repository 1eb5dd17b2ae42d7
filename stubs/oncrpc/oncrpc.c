/* Stand-in for oncrpc.dll, the ONC RPC library the Courier engine's Ethernet links use, which can't
   be had here. The start of MelbeZo and of the IED Configurator (050's InitClass) only loads and
   frees it to see it is there; nothing calls into it, so the library holds no function (the Courier
   engine stand-in, stubs/C32CSLib, needs none). */
