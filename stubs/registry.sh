#!/usr/bin/env bash
# Stand-in for the product this tool belongs to, which writes the database settings that SQLBakLite
# reads: NomSrvBd, NomBd, UsrBd and PswBd under HKLM\Software\Evrelix\Lattice Pro\, here in Mono's
# registry ($MONO_REGISTRY_PATH, else /etc/mono/registry). User and password are encoded as the
# GE_Encryt stand-in reads them: the Base64 of the UTF-8 text.
# Usage: stubs/registry.sh SERVER DATABASE USER PASSWORD
set -eu
dir="${MONO_REGISTRY_PATH:-/etc/mono/registry}/LocalMachine/software/evrelix/lattice pro"
mkdir -p "$dir"
xml() { local s=${1//&/&amp;}; s=${s//</&lt;}; printf %s "${s//>/&gt;}"; }
cat > "$dir/values.xml" <<XML
<values>
<value name="NomSrvBd" type="string">$(xml "$1")</value>
<value name="NomBd" type="string">$(xml "$2")</value>
<value name="UsrBd" type="string">$(printf %s "$3" | base64 -w0)</value>
<value name="PswBd" type="string">$(printf %s "$4" | base64 -w0)</value>
</values>
XML
