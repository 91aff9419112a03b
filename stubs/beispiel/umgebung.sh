# Environment of the example machine in folder $1, sourced by the start and the tests: Mono's
# options, the log folder Tmp, the registry, the SQL Server stand-in, the folders that the shell
# stand-in's special folders lie in, and the stand-in programs on PATH.
export BEISPIEL=$1 MONO_IOMAP=all Tmp=$1/tmp MONO_REGISTRY_PATH=$1/registry SQLSERVER_STANDIN=$1/sqlserver
export PUBLIC=$1/Users/Public USERPROFILE=$1/Users/Benutzer ALLUSERSPROFILE=$1/ProgramData APPDATA=$1/Users/Benutzer/AppData
PATH=$(realpath -m "$(dirname "${BASH_SOURCE[0]}")/../bin"):$PATH
