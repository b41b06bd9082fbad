// hex_md5 for the gravatar preview, handed on to npm's blueimp-md5 (its md5(s) is the hex digest),
// which the start puts before this file.
function hex_md5(s) { return md5(s); }
