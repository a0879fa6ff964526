-- DataSet: FM_LIEG_T_Raumbuch
-- Demo report of the report window stand-in (one line per room entry; see stubs/ISH/Reports.vb).
-- Col1 names the entry's kind, Col2 its text, Col13 the room's RKV id; the room's own line
-- (Filter 1, Col12 a room id) gets the plan images. {FLOORIDS}: the drawing's floors.
select e.col1 as "Col1", e.col2 as "Col2", e.col12 as "Col12", e.col13 as "Col13", e.filter as "Filter"
from (
    select 'Raum' as col1, r.tuersnr || ' (' || r.raumbuchnummer || ')' as col2,
           cast(md5(r.rkv_id) as uuid)::text as col12, r.rkv_id as col13, 1 as filter
    from qrr_raum r
    union all
    select 'Flächennutzung', rkv.GetAttValue(ar.attributes, 'NUTZUNG:'), null, ar.rkv_id, 0
    from rkv.t_items_area ar
    where ar.gewerk_id = 49 and ar.end_date is null and rkv.GetAttValue(ar.attributes, 'NUTZUNG:') is not null
    union all
    select 'Kosten', k.name || ' ' || cast(bk.prozent as varchar) || ' %', null, bk.rkv_id, 0
    from t_fm_belegkosten bk join t_kosten k on k.id = bk.kosten_id
    union all
    select 'Mietareal', d.bezeichnung, null, left(d.rkv_id, 22), 0
    from t_doc_ext d
    where d.bezeichnung like 'Mietvertrag%'
    union all
    select 'Elektro', 'Arbeitsplatz ' || right(p.rkv_id, 4), null, left(p.rkv_id, 22), 0
    from t_items_point p
    where p.gewerk_id = 196 and p.end_date is null
) e
where left(e.col13, 14) in ({FLOORIDS})
order by e.col13, e.filter desc, e.col1
