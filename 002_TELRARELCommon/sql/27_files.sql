-- Stored files: a FileRef row describes a file whose content lies in blob storage under the row's
-- ID (Helpers/FileUploadHelper uploads it there), so FileStorageName is that ID. Tax return files,
-- help texts, templates and data submission reports point at their FileRef; one nothing points at
-- is an orphan, which Jobs/FileRef_DeleteOrphans deletes with its blob.

ALTER TABLE fileref
    ADD COLUMN filesubtypeid int,
    ADD COLUMN clientid int,
    ADD COLUMN folderid int,
    ADD COLUMN filesize int,
    ADD COLUMN addeddatetime timestamp NOT NULL DEFAULT localtimestamp;

-- usp_SaveFileRef: a new file's record (or an existing one's, when FileRefID is given); the
-- ApplicationTypeID callers pass is the file's FileSubTypeID (16 = Data Submission), whose name
-- is the folder the file is filed under.
CREATE FUNCTION usp_savefileref(
    p_filerefid int DEFAULT NULL,
    p_filename varchar DEFAULT NULL,
    p_fileextension varchar DEFAULT NULL,
    p_applicationtypeid int DEFAULT NULL,
    p_clientid int DEFAULT NULL,
    p_folderid int DEFAULT NULL,
    p_filesize int DEFAULT NULL)
RETURNS TABLE (filerefid int)
LANGUAGE plpgsql AS $$
BEGIN
    IF p_filerefid IS NULL THEN
        IF COALESCE(p_filename, '') = '' THEN
            RAISE EXCEPTION '* The file name is required';
        END IF;
        INSERT INTO fileref (filename, fileextension, filesubtypeid, clientid, folderid, filesize)
        VALUES (p_filename, p_fileextension, p_applicationtypeid, p_clientid, p_folderid, p_filesize)
        RETURNING fileref.filerefid INTO p_filerefid;
    ELSE
        UPDATE fileref f SET filename = COALESCE(p_filename, f.filename),
            fileextension = COALESCE(p_fileextension, f.fileextension),
            filesubtypeid = COALESCE(p_applicationtypeid, f.filesubtypeid),
            clientid = COALESCE(p_clientid, f.clientid), folderid = COALESCE(p_folderid, f.folderid),
            filesize = COALESCE(p_filesize, f.filesize)
        WHERE f.filerefid = p_filerefid;
        IF NOT FOUND THEN
            RAISE EXCEPTION '* The file record % does not exist', p_filerefid;
        END IF;
    END IF;
    UPDATE fileref f SET filestoragename = f.filerefid::varchar,
        filereffullname = COALESCE(f.filename, '') || COALESCE(f.fileextension, ''),
        filesubtypeadminname = (SELECT s.filesubtypename FROM filesubtype s WHERE s.filesubtypeid = f.filesubtypeid)
    WHERE f.filerefid = p_filerefid;
    RETURN QUERY SELECT p_filerefid;
END $$;

-- usp_GetFileRef_OrphanList: the files that no tax return file, help text, template or tax
-- return (its data submission report) points at. Change logs keep the ID of a file they record
-- and do not hold it.
CREATE FUNCTION usp_getfileref_orphanlist(
    p_filerefid int DEFAULT NULL)
RETURNS TABLE (filerefid int, filereffullname varchar, fileextension varchar, filename varchar, filestoragename varchar, filesubtypeadminname varchar)
LANGUAGE sql STABLE AS $$
    SELECT t.filerefid, t.filereffullname, t.fileextension, t.filename, t.filestoragename, t.filesubtypeadminname
    FROM fileref t
    WHERE (p_filerefid IS NULL OR t.filerefid = p_filerefid)
      AND NOT EXISTS (SELECT FROM taxreturnfile x WHERE x.filerefid = t.filerefid)
      AND NOT EXISTS (SELECT FROM helptext x WHERE x.filerefid = t.filerefid)
      AND NOT EXISTS (SELECT FROM templatefile x WHERE x.filerefid = t.filerefid)
      AND NOT EXISTS (SELECT FROM taxreturn x WHERE x.datasubmissionreportfilerefid = t.filerefid)
    ORDER BY t.filerefid
$$;
