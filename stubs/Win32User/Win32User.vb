' The stand-in itself is native (user32.c -> libuser32.so); this assembly only carries it to the referencing programs.
