DELETE FROM ksp_sample
